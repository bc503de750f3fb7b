Namespace WindowsAppJwwMenseki
''' <summary>
''' Shown after 最終行 is chosen in Form2. GetFlg gives 1 to close the table and clear the totals,
''' or 2 to keep the totals.
''' </summary>
Public Class Form3
    ' Closing with the window's X counts as 累計を継続, so nothing is output or cleared.
    Private iFlg As Integer = 2

    Public Sub GetFlg(ByRef flg As Integer)
        flg = iFlg
    End Sub

    Private Sub Form3_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible Then iFlg = 2
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        iFlg = 1    '求積表を締めて累計をクリア
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        iFlg = 2    '累計を継続
        Me.Close()
    End Sub
End Class
End Namespace
