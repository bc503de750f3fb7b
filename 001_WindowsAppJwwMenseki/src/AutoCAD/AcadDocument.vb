Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadDocument. The Guid and DispIds must match AutoCAD's type
''' library, because calls go through IDispatch by DispId. GetVariable returns the system
''' variable's value boxed as an Object.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C5F0E321-B751-49D5-BAAC-DDC2FA67C6D8"), TypeIdentifier()> _
Public Interface AcadDocument

    <DispId(1)> _
    ReadOnly Property ModelSpace() As <MarshalAs(UnmanagedType.Interface)> AcadModelSpace

    <DispId(8)> _
    ReadOnly Property Linetypes() As <MarshalAs(UnmanagedType.Interface)> AcadLineTypes

    <DispId(25)> _
    Property ActiveLinetype() As <MarshalAs(UnmanagedType.Interface)> AcadLineType

    <DispId(41)> _
    ReadOnly Property Utility() As <MarshalAs(UnmanagedType.Interface)> IAcadUtility

    <DispId(51)> _
    Function GetVariable(<[In](), MarshalAs(UnmanagedType.BStr)> ByVal Name As String) As <MarshalAs(UnmanagedType.Struct)> Object

End Interface
End Namespace
