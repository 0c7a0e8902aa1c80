''' <summary>
''' The add-in's generated half that Globals.g.vb reads: the fields behind Globals.ThisAddIn and
''' Globals.Ribbons, and the (empty) collection of this add-in's ribbons.
''' </summary>
Partial Friend NotInheritable Class Globals

    Private Shared _ThisAddIn As ThisAddIn

    Private Shared _ThisRibbonCollection As ThisRibbonCollection
End Class

Partial Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub
End Class
