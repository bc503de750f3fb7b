' Declares a late-bound IDispatch interface with one COM method, GetPoint, which takes an optional
' point and an optional prompt as VARIANTs and returns a VARIANT.
Imports System.Runtime.InteropServices

Namespace AutoCAD
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("F693DA67-0534-44D8-BDA3-E20C5FA32BA0"), TypeIdentifier()> _
Public Interface IAcadUtility

    <DispId(1610743824)> _
    Function GetPoint(<[In](), [Optional](), MarshalAs(UnmanagedType.Struct)> Point As Object, <[In](), [Optional](), MarshalAs(UnmanagedType.Struct)> Prompt As Object) As <MarshalAs(UnmanagedType.Struct)> Object

End Interface
End Namespace
