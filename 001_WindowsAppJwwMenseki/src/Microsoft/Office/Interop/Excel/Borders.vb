' Declares a COM dispatch interface for an enumerable borders collection, with a read-write
' LineStyle VARIANT and a default indexer that returns one Border for each XlBordersIndex value.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("00020855-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Borders
        Inherits IEnumerable

        <DispId(119)> _
        Property LineStyle() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(0)> _
        Default ReadOnly Property _Default(<[In]()> ByVal Index As XlBordersIndex) As <MarshalAs(UnmanagedType.Interface)> Border

    End Interface

End Namespace
