' Stand-in for the Office shared library (Microsoft.Office.Core): the ribbon interfaces an add-in
' and its host talk through. The host (stubs/OfficeHost) implements IRibbonUI and IRibbonControl.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core

    <ComVisible(True)>
    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    <ComVisible(True)>
    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Context As Object
        ReadOnly Property Tag As String
    End Interface

    <ComVisible(True)>
    Public Interface IRibbonUI
        Sub Invalidate()
        Sub InvalidateControl(ControlID As String)
    End Interface
End Namespace
