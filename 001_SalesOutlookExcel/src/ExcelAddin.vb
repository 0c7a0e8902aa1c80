''' <summary>
''' The add-in Excel loads (VSTO): it takes Excel's Application as its host item and is reached
''' by the forms as Globals.ExcelAddin.
''' </summary>
<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObject(0)>
Public NotInheritable Class ExcelAddin
    Inherits Microsoft.Office.Tools.AddInBase

    Friend WithEvents Application As Microsoft.Office.Interop.Excel.Application

    Public Sub New(ByVal factory As Microsoft.Office.Tools.Excel.ApplicationFactory, ByVal serviceProvider As IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ExcelAddin")
        Globals.Factory = factory
    End Sub

    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Application = GetHostItem(Of Microsoft.Office.Interop.Excel.Application)(GetType(Microsoft.Office.Interop.Excel.Application), "Application")
        Globals.ExcelAddin = Me
    End Sub

    Protected Overrides Sub FinishInitialization()
        OnStartup()
    End Sub
End Class
