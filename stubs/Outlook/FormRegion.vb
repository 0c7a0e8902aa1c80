' Stand-in for Outlook's form-region interop types (Microsoft.Office.Interop.Outlook): the region
' object Outlook hands an add-in's form-region factory, the modes and sizes it is shown in, and how
' an item's window gets the regions of the add-ins that the add-in host (stubs/OfficeHost,
' assembly Outlook) loaded.
Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("Outlook")>

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlFormRegionMode
        olFormRegionRead = 0
        olFormRegionCompose = 1
        olFormRegionPreview = 2
    End Enum

    Public Enum OlFormRegionSize
        olFormRegionTypeSeparate = 0
        olFormRegionTypeAdjoining = 1
    End Enum

    Public Interface FormRegion
        ReadOnly Property Item As Object
        Sub Reflow()
    End Interface

    ' The host sets Show; an item's window (Display) calls ShowFor with the item and the control
    ' where its regions go.
    Friend NotInheritable Class FormRegionHosting
        Friend Shared Show As Action(Of Object, System.Windows.Forms.Control)

        Friend Shared Sub ShowFor(item As Object, window As System.Windows.Forms.Control)
            Show?.Invoke(item, window)
        End Sub
    End Class
End Namespace
