Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadLine. The Guid and DispId must match AutoCAD's type
''' library, because calls go through IDispatch by DispId. The base point is an Object holding a
''' Double array of three coordinates, and the angle is in radians.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("2577B2D6-F859-45D6-99A7-051D482D02BC"), TypeIdentifier()> _
Public Interface AcadLine

    <DispId(1290)> _
    Sub Rotate(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal BasePoint As Object, <[In]()> ByVal RotationAngle As Double)

End Interface
End Namespace
