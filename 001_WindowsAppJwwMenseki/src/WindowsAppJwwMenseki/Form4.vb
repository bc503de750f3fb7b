Namespace WindowsAppJwwMenseki
''' <summary>
''' Asks where the area table goes in Excel. GetFlg gives 1 for a new workbook, 2 for an existing
''' one and 3 for no output. For 2 the caller itself opens OpenFileDialog1 and reads FileName.
''' </summary>
Public Class Form4
    ' Closing with the window's X counts as 出力しない; the totals are already written by then.
    Private iFlg As Integer = 3

    Public Sub GetFlg(ByRef flg As Integer)
        flg = iFlg
    End Sub

    Private Sub Form4_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then iFlg = 3
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        iFlg = 1    '新規ブック
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        iFlg = 2    '既存ブック
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        iFlg = 3    '出力しない
        Me.Close()
    End Sub
End Class
End Namespace
