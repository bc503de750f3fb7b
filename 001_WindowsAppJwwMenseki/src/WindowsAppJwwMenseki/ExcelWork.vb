Namespace WindowsAppJwwMenseki
Partial Public Class ExcelWork

    Private sArrayR() As String
    Property sPath As String
    Property iRow As Integer
    Property SheetName As String
    Property TopCellName As String


    Sub Boundary(ByVal T As Integer)
        ' Holds T+1 entries (0 to T); earlier values are lost.
        ReDim sArrayR(T)
    End Sub

    Sub MakesArrayR(ByVal str As String, ByVal i As Integer)
        ' Needs Boundary called first, with i from 0 to T.
        sArrayR(i) = str
    End Sub

End Class

End Namespace
