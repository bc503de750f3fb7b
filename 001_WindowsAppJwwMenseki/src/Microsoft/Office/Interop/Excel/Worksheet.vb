Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's _Worksheet interface. The Guid and DispIds must match Excel's,
    ''' because calls go through IDispatch by DispId.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208D8-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Worksheet

        <DispId(110)> _
        Property Name() As <MarshalAs(UnmanagedType.BStr)> String

        <DispId(238)> _
        ReadOnly Property Cells() As <MarshalAs(UnmanagedType.Interface)> Range

    End Interface

End Namespace
