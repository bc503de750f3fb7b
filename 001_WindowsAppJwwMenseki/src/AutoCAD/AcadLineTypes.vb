Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadLineTypes. The Guid and DispIds must match AutoCAD's type
''' library, because calls go through IDispatch by DispId.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("2EB8451D-2CFB-4F35-A9D9-24323AB74350"), TypeIdentifier()> _
Public Interface AcadLineTypes

    <DispId(0)> _
    Function Item(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.Interface)> AcadLineType

    <DispId(3)> _
    Sub Load(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Name As String, <[In](), MarshalAs(UnmanagedType.BStr)> ByVal FileName As String)

End Interface
End Namespace
