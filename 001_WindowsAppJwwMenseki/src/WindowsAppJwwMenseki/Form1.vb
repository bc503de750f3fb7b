Namespace WindowsAppJwwMenseki
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The four dialogs are created once with this form and reused on every call, so each
    ''' ShowDialog shows the same instance again. MensekiMain reads their answers through GetFlg or
    ''' their public fields and controls after each modal show returns.
    ''' </summary>
    Dim MyForm2 As New Form2
    Dim MyForm3 As New Form3
    Dim MyForm4 As New Form4
    Dim MyForm5 As New Form5

    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' TextBox4 supplies the starting number only when no earlier records exist (iReadNum = -1);
    ''' otherwise numbering continues from the last record in the file.
    ''' </summary>
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox

    Public Sub MensekiMain()

        '集積計の読込
        If PolyFlg = True Then
            ' RuikeiRead is called only in polygon mode; otherwise iReadNum and sArrayD2 keep
            ' whatever values they already hold when MensekiMain starts.
            RuikeiRead()

            If iReadNum > -1 Then sSitsuName = "" '室名があればクリア

        End If


        If iReadNum = -1 Then    'ＴＸＴファイルがなかった場合
            FrstNum = TextBox4.Text 'フォームで入力した開始番号が一行目
            TtlNum = 0 'ポリゴン以前の個数はゼロ
        Else                        'ファイルが存在した場合
            FrstNum = 0        'フォームで開始を設定して無いのでゼロにしておく
            'ポリゴン以前の個数を抜き出す。個数は２行目にあり、６行ひとセットの配列
            TtlNum = Val(sArrayD2(((iReadNum + 1) / 6 - 1) * 6))
        End If

        TextIn()    '面積入力値チェック
        ' TextIn closes the form when fewer than three points were clicked: nothing more is written.
        If IsDisposed Then Exit Sub
        ' Mode 0 is used for every shape before its record is added; the end-of-series paths below
        ' call the same pair with 1, or AcadOut with 2 for the purge variant.
        TableMake(0, ACADflg)

        If ACADflg = False Then
            TextOut(0)
        Else
            AcadOut(0)
        End If

        Dim i As Integer
        Dim MyFlg1 As Integer
        Dim MyFlg2 As Integer
        Dim MyFlg3 As Integer
        If bRuikei Then
            ' Adds six slots after the last line (indices 0 to 5 when iReadNum is -1). Offsets
            ' from iReadNum: +1 number, +2 to +4 lengths or markers, +5 sign, code or area, +6
            ' running total.
            ReDim Preserve sArrayD2(iReadNum + 6)


            If ShpNum = SHAPE.SANKAKU Then
                sArrayD2(iReadNum + 1) = FrstNum + TtlNum + 1 ' ラインの場合
                sArrayD2(iReadNum + 2) = dLen1
                ' The second value is derived from the area so that dLen1 times it divided by 2
                ' gives back dArea * 1000000. Example: dArea 6, dLen1 4000 gives 6000000 / 4000 *
                ' 2 = 3000, and 4000 * 3000 / 2 = 6000000.
                sArrayD2(iReadNum + 3) = dArea * 1000000 / dLen1 * 2
                sArrayD2(iReadNum + 4) = "/2"
                If bMinus Then
                    sArrayD2(iReadNum + 5) = -1
                Else
                    sArrayD2(iReadNum + 5) = 1
                End If
            ElseIf ShpNum = SHAPE.SIKAKU Then
                sArrayD2(iReadNum + 1) = FrstNum + TtlNum + 1 ' ２辺の場合
                sArrayD2(iReadNum + 2) = dLen1
                sArrayD2(iReadNum + 3) = dLen2
                sArrayD2(iReadNum + 4) = ""
                If bMinus Then
                    sArrayD2(iReadNum + 5) = -1
                Else
                    sArrayD2(iReadNum + 5) = 1
                End If
            ElseIf ShpNum = SHAPE.DAIKEI Then
                ' A trapezoid advances the number by 2, where every other shape advances it by 1.
                sArrayD2(iReadNum + 1) = FrstNum + TtlNum + 2 '３辺の場合
                sArrayD2(iReadNum + 2) = dLen1
                sArrayD2(iReadNum + 3) = dLen2
                sArrayD2(iReadNum + 4) = dLen3

                ' The A code is 1 when not minus and strA is positive, 2 whenever strA is
                ' negative, and 3 when minus and strA is positive. A strA of zero matches no
                ' branch, so nothing is set here.
                If bMinus = False And Val(strA) > 0 Then
                    sArrayD2(iReadNum + 5) = "/1A"
                ElseIf bMinus = False And Val(strA) < 0 Then
                    sArrayD2(iReadNum + 5) = "/2A"
                ElseIf bMinus = True And Val(strA) < 0 Then
                    sArrayD2(iReadNum + 5) = "/2A"
                ElseIf bMinus = True And Val(strA) > 0 Then
                    sArrayD2(iReadNum + 5) = "/3A"
                End If

                ' The B letter is appended to the A code by the same rule using strB. Example:
                ' bMinus False, strA "5", strB "-2" gives "/1A2B".
                If bMinus = False And Val(strB) > 0 Then
                    sArrayD2(iReadNum + 5) = sArrayD2(iReadNum + 5) + "1B"
                ElseIf bMinus = False And Val(strB) < 0 Then
                    sArrayD2(iReadNum + 5) = sArrayD2(iReadNum + 5) + "2B"
                ElseIf bMinus = True And Val(strB) < 0 Then
                    sArrayD2(iReadNum + 5) = sArrayD2(iReadNum + 5) + "2B"
                ElseIf bMinus = True And Val(strB) > 0 Then
                    sArrayD2(iReadNum + 5) = sArrayD2(iReadNum + 5) + "3B"
                End If

            Else
                sArrayD2(iReadNum + 1) = FrstNum + TtlNum + 1 ' ポリゴンの場合
                sArrayD2(iReadNum + 2) = ""
                sArrayD2(iReadNum + 3) = ""
                sArrayD2(iReadNum + 4) = ""

                If bMinus Then
                    ' A polygon stores its area directly on the fifth line, negated when bMinus is
                    ' set, and leaves the three length lines empty.
                    sArrayD2(iReadNum + 5) = (dArea * -1).ToString
                Else
                    sArrayD2(iReadNum + 5) = dArea
                End If
            End If

            ' iRepeat counts the records that existed before this one; it is 0 for the first
            ' record of a series.
            iRepeat = (iReadNum + 1) / 6
            If iRepeat = 0 Then
                dAreaSum = Val(RuikeiSqr)
            Else
                ' Each pass overwrites dAreaSum, so only the last pass counts. With i = iRepeat
                ' the index is 6 * iRepeat - 1 = iReadNum, the previous record's total line, so
                ' the result is RuikeiSqr plus that total.
                For i = 1 To iRepeat
                    dAreaSum = Val(RuikeiSqr) + Val(sArrayD2(5 + 6 * (i - 1)))
                Next
            End If

            sArrayD2(iReadNum + 6) = dAreaSum


            ' Uses the system default encoding, the same one RuikeiRead reads with, so the file
            ' round-trips.
            System.IO.File.WriteAllLines(sFilePathD2, sArrayD2, System.Text.Encoding.Default)

            If PolyFlg = False Then


                ' Brings the process P_id and then this form to the front before the modal dialogs
                ' are shown.
                AppActivate(P_id)
                Me.Activate()

                'フォームを表示して、最終行か入力を継続するか
                If iRepeat = 0 Then
                    ' The first record shows a plain area label; later ones show the accumulated
                    ' total.
                    MyForm2.Label1.Text = "面積：" & Format(dAreaSum, "#,##0.00") + "㎡"  '追記 9/17
                Else
                    MyForm2.Label1.Text = "累積面積：" & Format(dAreaSum, "#,##0.00") + "㎡"  '追記 9/17
                End If
                MyForm2.ShowDialog()    'フォームのLoadの動作が完了してから次のコマンドへ
                MyForm2.GetFlg(MyFlg1)

                ' For choice 1 without ACAD output nothing further happens and Keizoku is left as
                ' it was.
                If MyFlg1 = 1 Then                '入力を継続する

                    If ACADflg = True Then
                        Keizoku = 1
                        Exit Sub
                    End If

                ElseIf MyFlg1 = 2 Then            '最終行である

                    Keizoku = 0
                    MyForm3.ShowDialog() 'フォームのLoadの動作が完了してから次のコマンドへ
                    MyForm3.GetFlg(MyFlg2)

                    ' Only choice 1 here writes the series out, purges and empties both files
                    ' before the Excel question; any other answer goes straight to Excel with the
                    ' files untouched.
                    If MyFlg2 = 1 Then            '一旦出力なし、また別のポリゴンを書く

                        TableMake(1, ACADflg)

                        If ACADflg = False Then
                            TextOut(1)
                        Else
                            AcadOut(2)      'Purge
                        End If

                        '集積計ファイルをクリア
                        System.IO.File.WriteAllText(sFilePathD2, String.Empty)

                        'ExcelFlgをクリア
                        sArrayD3 = System.IO.File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)  'ファイルの読込
                        ReDim Preserve sArrayD3(3)
                        sArrayD3(1) = ""
                        sArrayD3(2) = ""
                        sArrayD3(3) = ""
                        System.IO.File.WriteAllLines(sFilePathD3, sArrayD3, System.Text.Encoding.Default)

                    End If

                    ' The file dialog used below belongs to the default Form4 instance, not to
                    ' MyForm4, so its previous selection is cleared on that instance.
                    Form4.OpenFileDialog1.FileName = ""
                    MyForm4.ShowDialog() 'フォームのLoadの動作が完了してから次のコマンドへ
                    MyForm4.GetFlg(MyFlg3)

                    If MyFlg3 = 1 Then
                        ' The export reads sArrayD2 in memory, which still holds every record
                        ' including the new one even when the file was just emptied. iRow is the
                        ' count of earlier records.
                        Dim MyClass1 As New ExcelWork

                        MyClass1.iRow = iRepeat

                        Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                        MyClass1.Boundary(iEnd)

                        For i = 0 To iEnd
                            MyClass1.MakesArrayR(sArrayD2(i), i
                                                 )
                        Next
                        MyClass1.ExcelNew()

                    ElseIf MyFlg3 = 2 Then

                        ' If the file dialog is cancelled, the choice is offered once more on the
                        ' default Form4 instance below.
                        If Form4.OpenFileDialog1.ShowDialog() = DialogResult.OK Then

                            FileName = Form4.OpenFileDialog1.FileName
                            MyForm5.ShowDialog()
                            If MyForm5.Cancelflg = 0 Then
                                Dim sShtName As String = MyForm5.TextBox1.Text
                                Dim sTopCell As String = MyForm5.TextBox2.Text

                                Dim MyClass1 As New ExcelWork

                                MyClass1.sPath = FileName
                                MyClass1.iRow = iRepeat
                                MyClass1.SheetName = sShtName
                                MyClass1.TopCellName = sTopCell

                                Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                                MyClass1.Boundary(iEnd)

                                For i = 0 To iEnd
                                    MyClass1.MakesArrayR(sArrayD2(i), i)
                                Next

                                MyClass1.ExcelOpen()

                            Else
                                ' The totals were already written, so cancelling the sheet dialog
                                ' only purges, tells the user and closes.
                                Purge()
                                MessageBox.Show("面積の書き出しと累計は完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Me.Close()
                                Exit Sub
                            End If

                        Else
                            ' Second chance after a cancelled file dialog; cancelling the file
                            ' dialog again ends the step without purging or closing.
                            Form4.ShowDialog()
                            Form4.GetFlg(MyFlg3)
                            If MyFlg3 = 1 Then
                                Dim MyClass1 As New ExcelWork

                                MyClass1.iRow = iRepeat

                                Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                                MyClass1.Boundary(iEnd)

                                For i = 0 To iEnd
                                    MyClass1.MakesArrayR(sArrayD2(i), i)
                                Next

                                MyClass1.ExcelNew()
                            ElseIf MyFlg3 = 2 Then
                                If Form4.OpenFileDialog1.ShowDialog() = DialogResult.OK Then

                                    FileName = Form4.OpenFileDialog1.FileName
                                    MyForm5.ShowDialog()
                                    If MyForm5.Cancelflg = 0 Then
                                        Dim sShtName As String = MyForm5.TextBox1.Text
                                        Dim sTopCell As String = MyForm5.TextBox2.Text

                                        Dim MyClass1 As New ExcelWork

                                        MyClass1.sPath = FileName
                                        MyClass1.iRow = iRepeat
                                        MyClass1.SheetName = sShtName
                                        MyClass1.TopCellName = sTopCell

                                        Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                                        MyClass1.Boundary(iEnd)

                                        For i = 0 To iEnd
                                            MyClass1.MakesArrayR(sArrayD2(i), i)
                                        Next

                                        MyClass1.ExcelOpen()
                                    Else
                                        Purge()
                                        MessageBox.Show("面積の書き出しと累計は完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Me.Close()
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    ElseIf MyFlg3 = 3 Then  'やっぱりExcelいらない
                        ' Choice 3 skips Excel entirely; the same purge, message and close as a
                        ' cancelled sheet dialog follow.
                        Purge()
                        MessageBox.Show("面積の書き出しと累計は完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Me.Close()
                        Exit Sub
                    End If

                ElseIf MyFlg1 = 3 Then    '計算を打ち切る

                    ' Abort: the series is written out without purging, then purged explicitly,
                    ' and both files are reset so the next run starts a new series.
                    Keizoku = 0

                    TableMake(1, ACADflg)              'Purgeしない出力
                    If ACADflg = False Then
                        TextOut(1)
                    Else
                        AcadOut(1)                     'Purgeしない出力
                    End If

                    Purge()

                    '集積計ファイルをクリア
                    System.IO.File.WriteAllText(sFilePathD2, String.Empty)

                    'ExcelFlgをクリア
                    sArrayD3 = System.IO.File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)  'ファイルの読込
                    ReDim Preserve sArrayD3(3)
                    sArrayD3(1) = ""
                    sArrayD3(2) = ""
                    sArrayD3(3) = ""
                    System.IO.File.WriteAllLines(sFilePathD3, sArrayD3, System.Text.Encoding.Default)


                    ' Closing here also ends the step; nothing after the If blocks runs.
                    Me.Close()
                    Exit Sub                           '以降の処理をしない
                End If

            Else
                ' Polygon mode never asks whether to continue; it finishes only when LastFlg marks
                ' the last row.
                Keizoku = 1 'ポリゴン出力の場合は必ず継続の指示が出る
                If LastFlg = 1 Then 'つまり最終行

                    'ここまでに作成してきたデータのＴＸＴファイルをポリゴン以降だけにする
                    TableMake(1, ACADflg)
                    ' On the last polygon row the ACAD output routine is used whatever ACADflg
                    ' holds.
                    AcadOut(1) 'Purgeしない出力

                    '集積計ファイルをクリア
                    System.IO.File.WriteAllText(sFilePathD2, String.Empty)

                    'ExcelFlgをクリア
                    sArrayD3 = System.IO.File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)  'ファイルの読込
                    ReDim Preserve sArrayD3(3)
                    sArrayD3(1) = ""
                    sArrayD3(2) = ""
                    sArrayD3(3) = ""
                    System.IO.File.WriteAllLines(sFilePathD3, sArrayD3, System.Text.Encoding.Default)

                    ' Excel export after polygons happens only when bPolyExcel is set; otherwise
                    ' the step goes straight to Purge and close.
                    If bPolyExcel = True Then

                        AppActivate(P_id)
                        Me.Activate()

                        Form4.OpenFileDialog1.FileName = ""
                        MyForm4.ShowDialog() 'フォームのLoadの動作が完了してから次のコマンドへ
                        MyForm4.GetFlg(MyFlg3)
                        If MyFlg3 = 1 Then
                            Dim MyClass1 As New ExcelWork

                            MyClass1.iRow = iRepeat

                            Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                            MyClass1.Boundary(iEnd)

                            For i = 0 To iEnd
                                MyClass1.MakesArrayR(sArrayD2(i), i
                                                 )
                            Next
                            MyClass1.ExcelNew()

                        ElseIf MyFlg3 = 2 Then

                            If Form4.OpenFileDialog1.ShowDialog() = DialogResult.OK Then

                                FileName = Form4.OpenFileDialog1.FileName
                                MyForm5.ShowDialog()
                                If MyForm5.Cancelflg = 0 Then
                                    Dim sShtName As String = MyForm5.TextBox1.Text
                                    Dim sTopCell As String = MyForm5.TextBox2.Text

                                    Dim MyClass1 As New ExcelWork

                                    MyClass1.sPath = FileName
                                    MyClass1.iRow = iRepeat
                                    MyClass1.SheetName = sShtName
                                    MyClass1.TopCellName = sTopCell

                                    Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                                    MyClass1.Boundary(iEnd)

                                    For i = 0 To iEnd
                                        MyClass1.MakesArrayR(sArrayD2(i), i
                                                         )
                                    Next

                                    MyClass1.ExcelOpen()
                                Else
                                    Purge()
                                    MessageBox.Show("面積の書き出しと累計は完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Me.Close()
                                    Exit Sub
                                End If
                            Else
                                Form4.ShowDialog()
                                Form4.GetFlg(MyFlg3)
                                If MyFlg3 = 1 Then
                                    Dim MyClass1 As New ExcelWork

                                    MyClass1.iRow = iRepeat

                                    Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                                    MyClass1.Boundary(iEnd)

                                    For i = 0 To iEnd
                                        MyClass1.MakesArrayR(sArrayD2(i), i
                                                         )
                                    Next
                                    MyClass1.ExcelNew()

                                ElseIf MyFlg3 = 2 Then

                                    If Form4.OpenFileDialog1.ShowDialog() = DialogResult.OK Then

                                        FileName = Form4.OpenFileDialog1.FileName
                                        MyForm5.ShowDialog()
                                        If MyForm5.Cancelflg = 0 Then
                                            Dim sShtName As String = MyForm5.TextBox1.Text
                                            Dim sTopCell As String = MyForm5.TextBox2.Text

                                            Dim MyClass1 As New ExcelWork

                                            MyClass1.sPath = FileName
                                            MyClass1.iRow = iRepeat
                                            MyClass1.SheetName = sShtName
                                            MyClass1.TopCellName = sTopCell

                                            Dim iEnd As Integer = iReadNum + 6  '配列の末端番号
                                            MyClass1.Boundary(iEnd)

                                            For i = 0 To iEnd
                                                MyClass1.MakesArrayR(sArrayD2(i), i
                                                         )
                                            Next

                                            MyClass1.ExcelOpen()
                                        Else
                                            Purge()
                                            MessageBox.Show("面積の書き出しと累計は完了しています。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            Me.Close()
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Reached after any polygon export that did not already purge and exit,
                    ' including a cancelled second file dialog, so Purge runs once on every
                    ' last-row path.
                    Purge()

                    Me.Close()
                    Exit Sub

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads DATA2.ini into sArrayD2 and sets iReadNum to its last index, or -1 for no totals.
    ''' </summary>
    Sub RuikeiRead()
        sArrayD2 = System.IO.File.ReadAllLines(sFilePathD2, System.Text.Encoding.Default)  'ファイルの読込

        Dim iU As Integer = UBound(sArrayD2)
        ' ReadAllLines returns an empty array for an empty file (UBound -1). Files of up to two
        ' lines are also treated as holding no records, which MensekiMain reads as the start of a
        ' new series.
        If iU < 2 Then
            iReadNum = -1
        Else
            iReadNum = UBound(sArrayD2)
        End If
    End Sub

End Class
End Namespace
