Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Excel's Application coclass. Creating it starts Excel through COM, so the Guid must be
    ''' Excel's CLSID. It has no members of its own; calls go through the Application interface.
    ''' </summary>
    <ComImport(), Guid("00024500-0000-0000-C000-000000000046")> _
    Public Class ApplicationClass
    End Class

End Namespace
