Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Local equivalent of Excel's _Application interface. The Guid and DispIds must match Excel's,
    ''' because calls go through IDispatch by DispId. CoClass lets New Application() create Excel.
    ''' </summary>
    <ComImport(), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("000208D5-0000-0000-C000-000000000046"), TypeIdentifier(), CoClass(GetType(ApplicationClass))> _
    Public Interface Application

        <DispId(343)> _
        Property DisplayAlerts() As Boolean

        <DispId(572)> _
        ReadOnly Property Workbooks() As <MarshalAs(UnmanagedType.Interface)> Workbooks

        <DispId(302)> _
        Sub Quit()

    End Interface

End Namespace
