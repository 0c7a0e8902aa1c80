''' <summary>
''' The add-in class Outlook loads for the Constant Contact history form region. The region needs no
''' start-up work of its own; loading the add-in hands the factory to Globals, which the region's
''' factory and constructor use.
''' </summary>
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Globals.ThisAddIn = Me
    End Sub

    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub
End Class
