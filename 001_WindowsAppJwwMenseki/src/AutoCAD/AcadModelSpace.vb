Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadModelSpace. The Guid and DispIds must match AutoCAD's type
''' library, because calls go through IDispatch by DispId. Points are passed as Objects holding
''' Double arrays of three coordinates.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("34BD05D6-AC90-4409-8D22-D7B3C820E32B"), TypeIdentifier()> _
Public Interface AcadModelSpace

    <DispId(1546)> _
    Function AddCircle(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Center As Object, <[In]()> ByVal Radius As Double) As <MarshalAs(UnmanagedType.Interface)> AcadCircle

    <DispId(1572)> _
    Function AddText(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal TextString As String, <[In](), MarshalAs(UnmanagedType.Struct)> ByVal InsertionPoint As Object, <[In]()> ByVal Height As Double) As <MarshalAs(UnmanagedType.Interface)> AcadText

    <DispId(1581)> _
    Function AddLine(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal StartPoint As Object, <[In](), MarshalAs(UnmanagedType.Struct)> ByVal EndPoint As Object) As <MarshalAs(UnmanagedType.Interface)> AcadLine

End Interface
End Namespace
