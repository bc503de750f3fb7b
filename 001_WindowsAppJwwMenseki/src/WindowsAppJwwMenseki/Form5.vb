Namespace WindowsAppJwwMenseki
''' <summary>
''' Asks for the sheet name (TextBox1) and the table's top-left cell (TextBox2) in an existing
''' workbook. Cancelflg is 0 after OK and 1 after キャンセル.
''' </summary>
Public Class Form5
    ' Closing with the window's X counts as キャンセル.
    Public Property Cancelflg As Integer = 1

    Private Sub Form5_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        ' The texts are kept between showings; only the answer is reset.
        If Me.Visible Then Cancelflg = 1
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Cancelflg = 0
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Cancelflg = 1
        Me.Close()
    End Sub
End Class
End Namespace
