''' <summary>
''' The objects VSTO exposes to the project: the add-in and the Outlook factory it was given.
''' </summary>
Friend NotInheritable Class Globals

    Private Sub New()
    End Sub

    Friend Shared Property ThisAddIn As ThisAddIn

    Friend Shared Property Factory As Microsoft.Office.Tools.Outlook.Factory
End Class
