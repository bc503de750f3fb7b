Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Excel's XlLineStyle values; only the one the code uses is declared.
    ''' </summary>
    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

End Namespace
