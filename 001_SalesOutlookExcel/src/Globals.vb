''' <summary>
''' The objects VSTO exposes to the project: the add-in and the Excel factory it was given.
''' </summary>
Friend NotInheritable Class Globals

    Private Sub New()
    End Sub

    Friend Shared Property ExcelAddin As ExcelAddin

    Friend Shared Property Factory As Microsoft.Office.Tools.Excel.ApplicationFactory
End Class
