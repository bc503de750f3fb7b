Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's Sheets interface. The Guid and DispIds must match Excel's,
    ''' because calls go through IDispatch by DispId. For Each goes through IEnumerable, which the
    ''' runtime maps to the collection's _NewEnum (DispId -4).
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208D7-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Sheets
        Inherits IEnumerable

        <DispId(181)> _
        Function Add() As <MarshalAs(UnmanagedType.IDispatch)> Object

        <DispId(0)> _
        Default ReadOnly Property _Default(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.IDispatch)> Object

    End Interface

End Namespace
