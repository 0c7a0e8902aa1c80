''' <summary>
''' The add-in class Outlook loads for the SalesOutlook info section on mail items. It has no
''' start-up work of its own: loading it hands the host Application and the factory to Globals,
''' which the region and its factory use.
''' </summary>
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Friend Application As Microsoft.Office.Interop.Outlook.Application

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Outlook.Application)(GetType(Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
    End Sub

    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub
End Class
