Namespace WindowsAppJwwMenseki
''' <summary>
''' Shown after each area is added. Label1 is filled in by the caller before ShowDialog, and
''' GetFlg then gives the choice: 1 continue, 2 last row, 3 stop.
''' </summary>
Public Class Form2
    ' Closing with the window's X counts as 継続, which only keeps the totals already written.
    Private iFlg As Integer = 1

    Public Sub GetFlg(ByRef flg As Integer)
        flg = iFlg
    End Sub

    Private Sub Form2_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        ' The same instance is shown again for every area, so the choice is reset each time.
        If Me.Visible Then iFlg = 1
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        iFlg = 1    '入力を継続する
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        iFlg = 2    '最終行である
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        iFlg = 3    '計算を打ち切る
        Me.Close()
    End Sub
End Class
End Namespace
