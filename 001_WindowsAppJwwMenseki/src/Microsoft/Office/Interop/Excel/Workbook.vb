Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's _Workbook interface. The Guid and DispIds must match Excel's,
    ''' because calls go through IDispatch by DispId. Only the arguments the code passes are
    ''' declared; Excel treats the others as omitted.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208DA-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Workbook

        <DispId(485)> _
        ReadOnly Property Sheets() As <MarshalAs(UnmanagedType.Interface)> Sheets

        <DispId(1925)> _
        Sub SaveAs(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Filename As Object)

        <DispId(283)> _
        Sub Save()

        <DispId(277)> _
        Sub Close(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal SaveChanges As Object)

    End Interface

End Namespace
