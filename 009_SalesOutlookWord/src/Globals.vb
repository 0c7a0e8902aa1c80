''' <summary>
''' The objects VSTO exposes to the project: the add-in, the Word factory it was given and the
''' ribbons made for it.
''' </summary>
Friend NotInheritable Class Globals

    Private Sub New()
    End Sub

    Private Shared _ribbons As ThisRibbonCollection

    Friend Shared Property ThisAddIn As ThisAddIn

    Friend Shared Property Factory As Microsoft.Office.Tools.Word.ApplicationFactory

    Friend Shared ReadOnly Property Ribbons As ThisRibbonCollection
        Get
            If _ribbons Is Nothing Then _ribbons = New ThisRibbonCollection(Factory.GetRibbonFactory())
            Return _ribbons
        End Get
    End Property
End Class

''' <summary>
''' The ribbons of the add-in (Globals.Ribbons); each ribbon's property is in its designer file.
''' </summary>
Partial Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
