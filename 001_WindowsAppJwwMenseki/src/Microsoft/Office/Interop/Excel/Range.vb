Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's Range interface. The Guid and DispIds must match Excel's,
    ''' because calls go through IDispatch by DispId. Cells(row, column) and Columns(k) go through
    ''' the default member and return the cell or column boxed as an Object. Only the arguments
    ''' the code passes are declared; Excel treats the others as omitted.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("00020846-0000-0000-C000-000000000046"), TypeIdentifier()> _
    Public Interface Range

        <DispId(0)> _
        Default ReadOnly Property _Default(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal RowIndex As Object, <[In](), MarshalAs(UnmanagedType.Struct)> ByVal ColumnIndex As Object) As <MarshalAs(UnmanagedType.Struct)> Object

        ' Excel's ColumnIndex is optional. VB passes no argument for an omitted optional
        ' parameter only when it is declared in a referenced assembly, so the one-argument form,
        ' used by Columns(k), is a second declaration of the same DispId.
        <DispId(0)> _
        Default ReadOnly Property _Default(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal RowIndex As Object) As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(238)> _
        ReadOnly Property Cells() As <MarshalAs(UnmanagedType.Interface)> Range

        <DispId(197)> _
        ReadOnly Property Range(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Cell1 As Object, <[In](), MarshalAs(UnmanagedType.Struct)> ByVal Cell2 As Object) As <MarshalAs(UnmanagedType.Interface)> Range

        <DispId(241)> _
        ReadOnly Property Columns() As <MarshalAs(UnmanagedType.Interface)> Range

        <DispId(246)> _
        ReadOnly Property EntireColumn() As <MarshalAs(UnmanagedType.Interface)> Range

        <DispId(242)> _
        Property ColumnWidth() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(435)> _
        ReadOnly Property Borders() As <MarshalAs(UnmanagedType.Interface)> Borders

        <DispId(136)> _
        Property HorizontalAlignment() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(201)> _
        Property IndentLevel() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(209)> _
        Property ShrinkToFit() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(1097)> _
        Property NumberFormatLocal() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(6)> _
        Property Value() As <MarshalAs(UnmanagedType.Struct)> Object

        <DispId(564)> _
        Sub Merge()

        <DispId(1384)> _
        Sub UnMerge()

    End Interface

End Namespace
