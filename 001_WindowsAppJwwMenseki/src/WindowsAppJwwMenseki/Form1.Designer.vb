Imports System.Text

Namespace WindowsAppJwwMenseki
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Function IntputDate() As String()
        Dim sResArray(2) As String
        Dim sFlgL As Integer = 0
        Dim sFlgF As Integer = 0
        Dim sFlgI As Integer = 0
        'Laneシートから文字を取り込み
        sArrayL = IO.File.ReadAllLines(sFilePathL, System.Text.Encoding.Default)
        ' Keeps only the first line. An empty file gives one Nothing element, which equals "" in
        ' VB and takes the empty branch.
        ReDim Preserve sArrayL(0) '一クラスなので要素は「0」のみ
        If sArrayL(0) = "" Then
            sResArray(0) = 0
            sResArray(1) = 0
            sResArray(2) = 0
        Else
            'ユーザー設定に変更されてない場合のパスワードからみて書き換えられてるか判断
            If Strings.Right(Strings.Left(sArrayL(0), 3), 1) = 1 Then
                '初期設定のパスワードであれば、編集する事なし
                sFlgL = 1
            Else
                Dim sArrayPass(3) As String
                sArrayPass(0) = Strings.Right(Strings.Left(sArrayL(0), 3), 1)
                sArrayPass(1) = Strings.Right(Strings.Left(sArrayL(0), 18), 1)
                sArrayPass(2) = Strings.Right(Strings.Left(sArrayL(0), 42), 1)
                sArrayPass(3) = Strings.Right(Strings.Left(sArrayL(0), 53), 1)

                Dim sArrayYear(1) As String
                sArrayYear(0) = Strings.Right(Strings.Left(sArrayL(0), 9), 1)
                sArrayYear(1) = Strings.Right(Strings.Left(sArrayL(0), 25), 1)

                Dim sArrayBlock(1) As String
                sArrayBlock(0) = Strings.Right(Strings.Left(sArrayL(0), 38), 1)
                sArrayBlock(1) = Strings.Right(Strings.Left(sArrayL(0), 63), 1)

                '変更された配列を読み込み、並び終えてから一度代入にする
                If sArrayPass(0) = "2" And (sArrayPass(1) = "1" Or sArrayPass(1) = "0") Then
                    sArrayPass(0) = sArrayPass(0) & sArrayPass(1) & sArrayPass(2) & sArrayPass(3)
                Else
                    sArrayPass(0) = "2002"
                End If

                '変更された配列を読み込み、並び終えてから一度代入にする
                If sArrayYear(0) = "0" Or sArrayYear(0) = "1" Then
                    sArrayYear(0) = sArrayYear(0) & sArrayYear(1)
                Else
                    sArrayYear(0) = "02"
                End If

                ' Only "0" to "3" is accepted as the leading digit; anything else falls back to
                ' "02".
                If sArrayBlock(0) = "0" Or sArrayBlock(0) = "1" Or sArrayBlock(0) = "2" Or sArrayBlock(0) = "3" Then
                    sArrayBlock(0) = sArrayBlock(0) & sArrayBlock(1)
                Else
                    sArrayBlock(0) = "02"
                End If
                '値を振り分け
                sResArray(0) = sArrayPass(0)
                sResArray(1) = sArrayYear(0)
                sResArray(2) = sArrayBlock(0)
            End If
        End If
        ' ReadAllLines throws if the file is missing; nothing here catches it.
        sArrayF = IO.File.ReadAllLines(sFilePathF, System.Text.Encoding.Default)
        ReDim Preserve sArrayF(0) '一クラスなので要素は「0」のみ
        If sArrayF(0) = "" Then
            sFlgF = 0
        Else
            'ユーザー設定に変更されてない場合のパスワードからみて書き換えられてるか判断
            If Strings.Right(Strings.Left(sArrayF(0), 5), 1) = 5 Then
                '初期設定のパスワードであれば、編集する事なし
                sFlgF = 1
            End If
        End If
        sArrayI = IO.File.ReadAllLines(sFilePathI, System.Text.Encoding.Default)
        ReDim Preserve sArrayI(0) '一クラスなので要素は「0」のみ
        If sArrayI(0) = "" Then
            sFlgI = 0
        Else
            'ユーザー設定に変更されてない場合のパスワードからみて書き換えられてるか判断
            If Strings.Right(Strings.Left(sArrayI(0), 7), 1) = 7 Then
                '初期設定のパスワードであれば、編集する事なし
                sFlgI = 1
            End If
        End If

        ' All three result elements become 1 only when all three files pass their marker check.
        If sFlgL = 1 And sFlgF = 1 And sFlgI = 1 Then
            sResArray(0) = 1
            sResArray(1) = 1
            sResArray(2) = 1
        End If
        Return sResArray
    End Function
    Private Sub OutputDate()
        Dim tDate As Date = Date.Today '今日の日付をテキストボックスに記載

        Dim sToday1 As String
        Dim sToday2 As String
        Dim sToday3 As String
        Dim sToday4 As String
        Dim sToday5 As String
        Dim sToday6 As String
        Dim sToday7 As String
        Dim sToday8 As String

        ' The Date is turned into text with the current culture's short date format. Taking
        ' characters 1-4, 6-7 and 9-10 assumes a 10-character text with separators at 5 and 8;
        ' another format puts other characters here.
        sToday1 = Strings.Left(tDate, 1)
        sToday2 = Strings.Right(Strings.Left(tDate, 2), 1)
        sToday3 = Strings.Right(Strings.Left(tDate, 3), 1)
        sToday4 = Strings.Right(Strings.Left(tDate, 4), 1)
        sToday5 = Strings.Right(Strings.Left(tDate, 6), 1)
        sToday6 = Strings.Right(Strings.Left(tDate, 7), 1)
        sToday7 = Strings.Right(Strings.Left(tDate, 9), 1)
        sToday8 = Strings.Right(Strings.Left(tDate, 10), 1)

        'Laneシートに文字を代入
        ReDim sArrayL(0)
        ' The date characters land at positions 3, 9, 18, 25, 38, 42, 53 and 63, the ones
        ' IntputDate reads back. The file is written with Encoding.Default, the same encoding used
        ' to read it.
        sArrayL(0) = "32" & sToday1 & "46580" & sToday5 & "02153457" & sToday2 & "600417" & sToday6 & "763565863173" & sToday7 & "214" & sToday3 & "8058414566" & sToday4 & "714358629" & sToday8 & "58943858021751434198703341465073821468058560351432"
        '書き込み(出力
        IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)

        'Flameシートに文字を代入
        Dim r As New Random
        ' Next(0, 10) returns 0 to 9, so each value is one digit and the line length stays fixed.
        Dim sRan1 As String = CStr(r.Next(0, 10))
        Dim sRan2 As String = CStr(r.Next(0, 10))
        Dim sRan3 As String = CStr(r.Next(0, 10))
        Dim sRan4 As String = CStr(r.Next(0, 10))
        Dim sRan5 As String = CStr(r.Next(0, 10))
        Dim sRan6 As String = CStr(r.Next(0, 10))
        Dim sRan7 As String = CStr(r.Next(0, 10))
        Dim sRan8 As String = CStr(r.Next(0, 10))
        ReDim sArrayF(0)
        sArrayF(0) = "5358" & sRan1 & "35410582055802" & sRan2 & "2721300485704739" & sRan3 & "2096384295623408610" & sRan4 & "39005725603" & sRan5 & "396" & sRan6 & "931723918480502348" & sRan7 & "0257123985" & sRan8 & "418951924656623479"
        '書き込み(出力
        IO.File.WriteAllLines(sFilePathF, sArrayF, System.Text.Encoding.Default)

        'Itemシートに文字を代入
        ReDim sArrayI(0)
        ' Uses the same random digits as the F line, in a different order.
        sArrayI(0) = "755206" & sRan4 & "91057234552" & sRan8 & "02058634576123757203985" & sRan3 & "107520399" & sRan2 & "020150670245" & sRan7 & "1289927123048505" & sRan1 & "0410567" & sRan5 & "92507621274567236" & sRan8 & "094157902342"
        '書き込み(出力
        IO.File.WriteAllLines(sFilePathI, sArrayI, System.Text.Encoding.Default)
    End Sub
    Private Sub InitializeDate()
        Dim r As New Random
        Dim sToday1 As String = 1
        Dim sToday2 As String = 0
        Dim sToday3 As String = 2
        Dim sToday4 As String = 1
        Dim sToday5 As String = 0
        Dim sToday6 As String = 5
        Dim sToday7 As String = 0
        Dim sToday8 As String = 1
        Dim sToday9 As String = 1

        Dim sRan1 As String = CStr(r.Next(0, 10))
        Dim sRan2 As String = CStr(r.Next(0, 10))
        Dim sRan3 As String = 1
        Dim sRan4 As String = CStr(r.Next(0, 10))
        Dim sRan5 As String = CStr(r.Next(0, 10))
        Dim sRan6 As String = CStr(r.Next(0, 10))
        Dim sRan7 As String = CStr(r.Next(0, 10))

        'Laneシートに文字を代入
        ReDim sArrayL(0)
        sArrayL(0) = "32" & sToday1 & "46580" & sToday5 & "02153457" & sToday2 & "600417" & sToday6 & "763565863173" & sToday7 & "214" & sToday3 & "8058414566" & sToday4 & "714358629" & sToday8 & "58943858021751434198703341465073821468058560351432"
        '書き込み(出力
        IO.File.WriteAllLines(sFilePathL, sArrayL, System.Text.Encoding.Default)

        'Flameシートに文字を代入
        ReDim sArrayF(0)
        sArrayF(0) = "5358" & sToday9 & "35410582055802" & sRan1 & "2721300485704739" & sRan2 & "2096384295623408610" & sRan3 & "39005725603" & sRan4 & "396" & sRan5 & "931723918480502348" & sRan6 & "0257123985" & sRan7 & "418951924656623479"
        '書き込み(出力
        IO.File.WriteAllLines(sFilePathF, sArrayF, System.Text.Encoding.Default)

        'Itemシートに文字を代入
        ReDim sArrayI(0)
        sArrayI(0) = "755206" & sRan3 & "91057234552" & sRan7 & "02058634576123757203985" & sRan2 & "107520399" & sRan1 & "020150670245" & sRan6 & "1289927123048505" & sToday9 & "0410567" & sRan4 & "92507621274567236" & sRan7 & "094157902342"
        '書き込み(出力
        IO.File.WriteAllLines(sFilePathI, sArrayI, System.Text.Encoding.Default)
    End Sub

    ''' <summary>
    ''' ReDim without Preserve discards the contents. Each array keeps one element (returnPnt keeps
    ''' three), so index 0 stays valid.
    ''' </summary>
    Public Sub Purge()
        PolyFlg = False
        LastFlg = 0
        ReDim sArrayD(0)
        ReDim sArrayD2(0)
        ReDim sArrayD3(0)
        ReDim sArrayL(0)
        ReDim sArrayF(0)
        ReDim sArrayI(0)
        ReDim iLine(0)
        ReDim stLine(0)
        ReDim returnPnt(2)
        ReDim stTable.Rows(0)
        ReDim stTable.Columns(0)
        ReDim stTable.TopMdsPst(0)
        ReDim stTable.CntnsPst(0, 0)
        ReDim stTable.BtmSum1Pst(0)
        ReDim stTable.BtmSum2Pst(0)
    End Sub

    ''' <summary>
    ''' Unchecking the name option clears the name text, so no stale name is kept.
    ''' </summary>
    Private Sub CheckBox5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox5.CheckedChanged
        If CheckBox5.Checked = False Then
            TextBox3.Text = ""
        End If
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base Dispose still runs if components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Button1.Location = New System.Drawing.Point(23, 249)
        Me.Button1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(172, 34)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "決　定"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(343, 82)
        Me.Label3.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(145, 18)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "③使用する文字種"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(532, 93)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(56, 25)
        Me.TextBox2.TabIndex = 14
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(15, 18)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(106, 22)
        Me.CheckBox1.TabIndex = 5
        Me.CheckBox1.Text = "寸法記入"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(15, 62)
        Me.CheckBox2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(110, 22)
        Me.CheckBox2.TabIndex = 6
        Me.CheckBox2.Text = "たすき掛け"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(158, 18)
        Me.CheckBox3.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(106, 22)
        Me.CheckBox3.TabIndex = 7
        Me.CheckBox3.Text = "外形記入"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(158, 62)
        Me.CheckBox4.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(106, 22)
        Me.CheckBox4.TabIndex = 8
        Me.CheckBox4.Text = "帖数記入"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Menu
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.TextBox4)
        Me.Panel1.Controls.Add(Me.CheckBox4)
        Me.Panel1.Controls.Add(Me.CheckBox3)
        Me.Panel1.Controls.Add(Me.CheckBox5)
        Me.Panel1.Controls.Add(Me.TextBox3)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Location = New System.Drawing.Point(23, 38)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(295, 186)
        Me.Panel1.TabIndex = 15
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(220, 146)
        Me.TextBox4.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(56, 25)
        Me.TextBox4.TabIndex = 13
        Me.TextBox4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Location = New System.Drawing.Point(15, 106)
        Me.CheckBox5.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(120, 22)
        Me.CheckBox5.TabIndex = 6
        Me.CheckBox5.Text = "名称記入 ："
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(158, 102)
        Me.TextBox3.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(117, 25)
        Me.TextBox3.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(72, 150)
        Me.Label2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(127, 18)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "番号の初期値 ："
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(343, 24)
        Me.Label1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(167, 18)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "②小数点以下の桁数"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(532, 34)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(56, 25)
        Me.TextBox1.TabIndex = 11
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 16)
        Me.Label5.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 18)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "①表示内容"
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Location = New System.Drawing.Point(343, 189)
        Me.CheckBox6.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(106, 22)
        Me.CheckBox6.TabIndex = 17
        Me.CheckBox6.Text = "面積累計"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(223, 249)
        Me.Button2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(172, 34)
        Me.Button2.TabIndex = 19
        Me.Button2.Text = "キャンセル"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(342, 45)
        Me.Label6.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(133, 18)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "(0～6までを入力)"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(342, 104)
        Me.Label4.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 18)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "（1～10までを入力）"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xlsx"
        Me.SaveFileDialog1.Filter = "Excel ブック(*.xlsx)|*.xlsx|Excel 97-2003 ブック(*.xls)|*.xls"
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Location = New System.Drawing.Point(470, 189)
        Me.CheckBox7.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(124, 22)
        Me.CheckBox7.TabIndex = 23
        Me.CheckBox7.Text = "求積表作成"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.Location = New System.Drawing.Point(343, 146)
        Me.CheckBox8.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(85, 22)
        Me.CheckBox8.TabIndex = 24
        Me.CheckBox8.Text = "負の値"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(422, 249)
        Me.Button3.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(172, 34)
        Me.Button3.TabIndex = 25
        Me.Button3.Text = "累積消去"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Red
        Me.Label7.Location = New System.Drawing.Point(367, 190)
        Me.Label7.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(78, 18)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "累計中　"
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.Location = New System.Drawing.Point(470, 146)
        Me.CheckBox9.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(106, 22)
        Me.CheckBox9.TabIndex = 27
        Me.CheckBox9.Text = "端数処理"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(10.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(617, 309)
        Me.Controls.Add(Me.CheckBox9)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.CheckBox8)
        Me.Controls.Add(Me.CheckBox7)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.CheckBox6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "各種設定"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label3 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label5 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Public WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents Label2 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents CheckBox9 As CheckBox
End Class
End Namespace
