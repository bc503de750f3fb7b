Imports System.IO

Namespace WindowsAppJwwMenseki
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button1 As Windows.Forms.Button
    Friend WithEvents CheckBox1 As Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents TextBox3 As Windows.Forms.TextBox
    Friend WithEvents CheckBox6 As Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As Windows.Forms.CheckBox
    Friend WithEvents CheckBox8 As Windows.Forms.CheckBox
    Friend WithEvents Label7 As Windows.Forms.Label

    Public Property Keizoku As Integer
    Public Property PolyFlg As Boolean
    Public Property ACADflg As Boolean
    Public Property LastFlg As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The trial check comes first: a first start records today, and a start more than 30 days
    ''' after the recorded date ends the program. Then the saved settings (DATA.ini) and the
    ''' running totals (DATA2.ini) are read into the dialog.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not (File.Exists(sFilePathL) And File.Exists(sFilePathF) And File.Exists(sFilePathI)) Then
            InitializeDate()
        End If
        Dim sDate() As String = IntputDate()
        If Not (sDate(0) = "1" And sDate(1) = "1" And sDate(2) = "1") Then
            If Val(sDate(0)) = 0 Then
                OutputDate()    '試用開始日の記録
            ElseIf Date.Today > New Date(Val(sDate(0)), Val(sDate(1)), Val(sDate(2))).AddDays(30) Then
                MessageBox.Show("試用期間が終了しました。", "注意", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
                Exit Sub
            End If
        End If

        ' 引数 acad: AutoCAD の外形から求積する、poly: AutoCAD で複数の外形を続けて求積する
        Dim sArgs() As String = Environment.GetCommandLineArgs()
        PolyFlg = sArgs.Contains("poly")
        ACADflg = PolyFlg Or sArgs.Contains("acad")

        sArrayD = File.ReadAllLines(sFilePathD, System.Text.Encoding.Default)
        RuikeiRead()
        SettingRead()
        ' While totals run, Label7 stands in CheckBox6's place and numbering goes on from DATA2.ini.
        Label7.Visible = iReadNum > -1
        CheckBox6.Visible = Not Label7.Visible
        CheckBox6.Checked = Label7.Visible
        TextBox4.Enabled = Not Label7.Visible
    End Sub

    ''' <summary>
    ''' 決定: takes the options into Hairetsu, saves them to DATA.ini at the indexes Load reads,
    ''' runs MensekiMain and closes, so that JW_CAD draws jwc_temp.txt.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        iDecimal = Val(TextBox1.Text)
        If iDecimal > 6 Then
            MessageBox.Show("小数点以下の桁数を6とします。", "注意")
            iDecimal = 6
        ElseIf iDecimal < 0 Or TextBox1.Text = "" Then
            MessageBox.Show("小数点以下の桁数を0とします。", "注意")
            iDecimal = 0
        End If
        iCngTxtType = Val(TextBox2.Text)
        If iCngTxtType > 10 Then
            MessageBox.Show("文字種を10とします。", "注意")
            iCngTxtType = 10
        ElseIf iCngTxtType < 1 Then
            MessageBox.Show("文字種を1とします。", "注意")
            iCngTxtType = 1
        End If
        If CheckBox5.Checked = True And TextBox3.Text = "" Then
            MessageBox.Show("名称欄が未記入です。", "注意")
            ActiveControl = TextBox3
            Exit Sub
        End If

        bSunpou = CheckBox1.Checked
        bTasuki = CheckBox2.Checked
        bGaikei = CheckBox3.Checked
        bJhousu = CheckBox4.Checked
        bSitsu = CheckBox5.Checked
        sSitsuName = TextBox3.Text
        bKyuHyou = CheckBox7.Checked
        bMinus = CheckBox8.Checked
        ' A polygon series always runs on totals; there CheckBox6 reads Excel出力.
        If PolyFlg = True Then
            bRuikei = True
            bPolyExcel = CheckBox6.Checked
        Else
            bRuikei = CheckBox6.Checked
        End If
        If CheckBox9.Checked = True Then
            Dim MyForm9 As New Form9
            MyForm9.ShowDialog()
        End If

        ReDim Preserve sArrayD(13)
        sArrayD(0) = "Sunpou:" & LCase(bSunpou)
        sArrayD(1) = "Tasuki:" & LCase(bTasuki)
        sArrayD(2) = "Gaikei:" & LCase(bGaikei)
        sArrayD(3) = "Jhousu:" & LCase(bJhousu)
        sArrayD(4) = "Sitsumei:" & LCase(bSitsu)
        sArrayD(6) = iDecimal
        sArrayD(7) = iCngTxtType
        sArrayD(8) = "KyuHyou:" & LCase(bKyuHyou)
        sArrayD(10) = TextBox4.Text
        File.WriteAllLines(sFilePathD, sArrayD, System.Text.Encoding.Default)

        If ACADflg = True Then
            AcadMain()
        Else
            MensekiMain()
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' AutoCAD mode: each outline is picked in the running AutoCAD and MensekiMain runs on it, again
    ''' while Keizoku is 1. With PolyFlg every outline is picked first, then they run in order with
    ''' LastFlg 1 on the last. The text height is AutoCAD's current TEXTSIZE.
    ''' </summary>
    Private Sub AcadMain()
        Dim AcadApp As AutoCAD.AcadApplication = GetObject(, "AutoCAD.Application")
        sTextH = AcadApp.ActiveDocument.GetVariable("TEXTSIZE")
        If PolyFlg = True Then
            Dim Outlines As New List(Of Hairetsu.Line())
            Dim Outline() As Hairetsu.Line = AcadOutline(AcadApp)
            Do Until Outline Is Nothing
                Outlines.Add(Outline)
                Outline = AcadOutline(AcadApp)
            Loop
            For i As Integer = 0 To Outlines.Count - 1
                iLinePre = Outlines(i)
                If i = Outlines.Count - 1 Then LastFlg = 1
                MensekiMain()
            Next
        Else
            Do
                Keizoku = 0
                iLinePre = AcadOutline(AcadApp)
                If iLinePre Is Nothing Then Exit Do
                RuikeiRead()    '前の外形までの累計
                MensekiMain()
            Loop While Keizoku = 1
        End If
    End Sub

    ''' <summary>
    ''' The points picked in AutoCAD until Enter, as the segments of the closed outline the way TextIn
    ''' builds them from hp points (the last point joins the first). Nothing when no point is picked.
    ''' </summary>
    Private Function AcadOutline(AcadApp As AutoCAD.AcadApplication) As Hairetsu.Line()
        Dim Pnts As New List(Of Double())
        Do
            Try
                Pnts.Add(AcadApp.ActiveDocument.Utility.GetPoint(Type.Missing, "求積範囲の点を指定 (Enter で終了): "))
            Catch ex As Exception
                Exit Do     'Enter で入力終了
            End Try
        Loop
        If Pnts.Count = 0 Then Return Nothing

        Dim Lines(Pnts.Count - 1) As Hairetsu.Line
        For i As Integer = 0 To Pnts.Count - 1
            Lines(i).stPoint.ptX = Pnts(i)(0)
            Lines(i).stPoint.ptY = Pnts(i)(1)
            Lines(i).enPoint.ptX = Pnts((i + 1) Mod Pnts.Count)(0)
            Lines(i).enPoint.ptY = Pnts((i + 1) Mod Pnts.Count)(1)
        Next
        Return Lines
    End Function

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' The prompt appears only while Label7 is shown; otherwise the dialog closes without
        ' touching the saved files.
        If Label7.Visible = True Then
            If MessageBox.Show("累積を初期化しますか?", "累積継続確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Writing an empty string leaves the file present but zero-length.
                System.IO.File.WriteAllText(sFilePathD2, String.Empty)
                sArrayD3 = File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)
                ' Growing the array to four elements makes indexes 1-3 valid even when the file is
                ' shorter. Element 0 is kept and lines after index 3 are dropped.
                ReDim Preserve sArrayD3(3)
                sArrayD3(1) = ""
                sArrayD3(2) = ""
                sArrayD3(3) = ""
                ' Reading and writing both use the system ANSI code page, so element 0 keeps its
                ' encoding.
                System.IO.File.WriteAllLines(sFilePathD3, sArrayD3, System.Text.Encoding.Default)
            End If
        End If
        ' These steps run whether the answer was Yes, No, or no prompt was shown.
        Button1.Enabled = True
        Keizoku = 0
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Button1.Enabled = True
        Label7.Visible = False
        CheckBox6.Visible = True
        Keizoku = 0
        System.IO.File.WriteAllText(sFilePathD2, String.Empty)
        sArrayD3 = File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)
        ReDim Preserve sArrayD3(3)
        sArrayD3(1) = ""
        sArrayD3(2) = ""
        sArrayD3(3) = ""
        System.IO.File.WriteAllLines(sFilePathD3, sArrayD3, System.Text.Encoding.Default)
        iReadNum = -1
        SettingRead()
    End Sub

    ''' <summary>
    ''' Puts the settings held in sArrayD (DATA.ini) into the controls; Load and Button3_Click share it.
    ''' </summary>
    Private Sub SettingRead()
        ' Missing settings become Nothing, which VB's "=" treats as equal to "", so they fall into
        ' the else branches.
        ReDim Preserve sArrayD(13)

        Button1.Enabled = True
        If sArrayD(0) = "Sunpou:true" Then
            CheckBox1.Checked = True
        Else
            bSunpou = False
            CheckBox1.Checked = False
        End If
        If sArrayD(1) = "Tasuki:true" Then
            bTasuki = True
            CheckBox2.Checked = True
        Else
            bTasuki = False
            CheckBox2.Checked = False
        End If
        If sArrayD(2) = "Gaikei:true" Then
            bGaikei = True
            CheckBox3.Checked = True
        Else
            bGaikei = False
            CheckBox3.Checked = False
        End If
        If sArrayD(3) = "Jhousu:true" Then
            bJhousu = True
            CheckBox4.Checked = True
        Else
            bJhousu = False
            CheckBox4.Checked = False
        End If
        TextBox1.Text = sArrayD(6)
        TextBox2.Text = sArrayD(7)
        TextBox4.Text = sArrayD(10)
        TextBox4.Enabled = False
        If sArrayD(8) = "KyuHyou:true" Then
            bKyuHyou = True
            CheckBox7.Checked = True
        ElseIf sArrayD(8) = "" Then
            bKyuHyou = True
            CheckBox7.Checked = True
        Else
            bKyuHyou = False
            CheckBox7.Checked = False
        End If
        TextBox3.Enabled = True
        CheckBox5.Enabled = True
        CheckBox6.Enabled = True
        TextBox1.Enabled = True
        TextBox2.Enabled = True
        If sArrayD(4) = "Sitsumei:true" Then
            bSitsu = True
            CheckBox5.Checked = True
        Else
            bSitsu = False
            CheckBox5.Checked = False
        End If
        TextBox3.Text = ""
        ActiveControl = TextBox3

        CheckBox6.Checked = False
        CheckBox8.Checked = False

        ' This runs after the saved settings load, so PolyFlg overrides the saved CheckBox3 value.
        If PolyFlg = True Then
            CheckBox3.Checked = False
            CheckBox6.Text = "Excel出力"
        End If

    End Sub

End Class
End Namespace
