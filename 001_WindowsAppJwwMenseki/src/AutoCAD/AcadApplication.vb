Imports System.Runtime.InteropServices

Namespace AutoCAD
''' <summary>
''' Local equivalent of AutoCAD's IAcadApplication. The Guid and DispIds must match AutoCAD's type
''' library, because calls go through IDispatch by DispId. The object is obtained with GetObject,
''' so no coclass is declared.
''' </summary>
<ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("52EE1CD2-A793-4DEC-9DF9-71CE75881F05"), TypeIdentifier()> _
Public Interface AcadApplication

    <DispId(1)> _
    Property Visible() As Boolean

    <DispId(5)> _
    ReadOnly Property ActiveDocument() As <MarshalAs(UnmanagedType.Interface)> AcadDocument

End Interface
End Namespace
