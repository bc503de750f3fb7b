Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadCircle. The Guid and DispId must match AutoCAD's type
''' library, because calls go through IDispatch by DispId. The base point is an Object holding a
''' Double array of three coordinates, and the angle is in radians.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("36BB03E5-4534-4F21-9C9C-0C09C0DC1CF7"), TypeIdentifier()> _
Public Interface AcadCircle

    <DispId(1290)> _
    Sub Rotate(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal BasePoint As Object, <[In]()> ByVal RotationAngle As Double)

End Interface
End Namespace
