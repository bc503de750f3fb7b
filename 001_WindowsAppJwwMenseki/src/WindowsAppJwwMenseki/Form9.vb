' Lets the user choose a rounding mode for fractions. On load, the form reads DATA3.ini into the
' shared sArrayD3 and checks the radio button that matches its first line. Button1 stores the
' checked choice in the shared iRound as a ROUND value and closes the form. Button2 shows a notice
' that fractions are rounded half up, then closes without changing iRound.
Imports System.IO
Namespace WindowsAppJwwMenseki
Public Class Form9
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        MessageBox.Show("四捨五入で端数処理します。", "通知", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Me.Close()
    End Sub

    Private Sub Form9_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        sArrayD3 = File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)
        ' Keeps only the first line; an empty file leaves a single Nothing element, which matches
        ' no code and so selects RadioButton1.
        ReDim Preserve sArrayD3(0)

        If sArrayD3(0) = "1" Then
            RadioButton1.Checked = True
        ElseIf sArrayD3(0) = "2" Then
            RadioButton2.Checked = True
        ElseIf sArrayD3(0) = "3" Then
            RadioButton3.Checked = True
        Else
            RadioButton1.Checked = True
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If RadioButton1.Checked Then
            iRound = ROUND.SHISYAGONYU
        ElseIf RadioButton2.Checked Then
            iRound = ROUND.KIRIAGE
        ElseIf RadioButton3.Checked Then
            iRound = ROUND.KIRISUTE
        Else
            iRound = ROUND.SHISYAGONYU
        End If

        Me.Close()
    End Sub
End Class
End Namespace
