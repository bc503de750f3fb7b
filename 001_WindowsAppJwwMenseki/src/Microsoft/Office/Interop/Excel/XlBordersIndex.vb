Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Excel's XlBordersIndex values, used to pick one edge from Borders.
    ''' </summary>
    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

End Namespace
