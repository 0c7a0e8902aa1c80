''' <summary>
''' The add-in class Outlook loads for the MailChimp uploader: at start-up it puts MainScreen in a
''' task pane of the Outlook window. MainScreen reaches Outlook through Globals.ThisAddIn.Application.
''' </summary>
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Friend Application As Microsoft.Office.Interop.Outlook.Application
    Friend CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
    Private myCustomTaskPane As Microsoft.Office.Tools.CustomTaskPane

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Outlook.Application)(GetType(Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    Private Sub ThisAddIn_Startup() Handles Me.Startup
        myCustomTaskPane = CustomTaskPanes.Add(New MainScreen(), "JalviLin MailChimp Uploader")
        myCustomTaskPane.Visible = True
    End Sub

    Protected Overrides Sub OnShutdown()
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub
End Class
