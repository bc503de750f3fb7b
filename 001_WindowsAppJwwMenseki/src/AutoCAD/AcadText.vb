Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadText. The Guid and DispId must match AutoCAD's type
''' library, because calls go through IDispatch by DispId. The base point is an Object holding a
''' Double array of three coordinates, and the angle is in radians.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C55A31FC-EF95-428D-B7BB-083A692DFC8C"), TypeIdentifier()> _
Public Interface AcadText

    <DispId(1290)> _
    Sub Rotate(<[In](), MarshalAs(UnmanagedType.Struct)> ByVal BasePoint As Object, <[In]()> ByVal RotationAngle As Double)

End Interface
End Namespace
