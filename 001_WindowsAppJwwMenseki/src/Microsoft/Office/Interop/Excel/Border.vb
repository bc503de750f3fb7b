Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's Border interface, the item type of Borders. The Guid and DispId
    ''' must match Excel's, because calls go through IDispatch by DispId.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("00020854-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Border

        <DispId(119)> _
        Property LineStyle() As <MarshalAs(UnmanagedType.Struct)> Object

    End Interface

End Namespace
