Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Excel's Constants values; only the one the code uses is declared.
    ''' </summary>
    Public Enum Constants
        xlLeft = -4131
    End Enum

End Namespace
