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

    Private Sub Button2_Click(sender As Object, e As EventArgs)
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

    Private Sub Button3_Click(sender As Object, e As EventArgs)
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
