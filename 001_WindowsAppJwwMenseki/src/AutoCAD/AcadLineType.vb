Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadLineType. The code only passes linetypes around, so no
''' member is declared; the Guid must match AutoCAD's type library.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("195E95A0-500A-4187-9EAC-E033BB9B1B08"), TypeIdentifier()> _
Public Interface AcadLineType

End Interface
End Namespace
