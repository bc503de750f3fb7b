Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's Workbooks interface. The Guid and DispIds must match Excel's,
    ''' because calls go through IDispatch by DispId. Only the arguments the code passes are
    ''' declared; Excel treats the others as omitted.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208DB-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Workbooks

        <DispId(1923)> _
        Function Open(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Filename As String) As <MarshalAs(UnmanagedType.Interface)> Workbook

        <DispId(181)> _
        Function Add() As <MarshalAs(UnmanagedType.Interface)> Workbook

    End Interface

End Namespace
