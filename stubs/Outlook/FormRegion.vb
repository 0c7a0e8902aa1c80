' Stand-in for Outlook's form-region interop type (Microsoft.Office.Interop.Outlook): the region
' object Outlook hands an add-in's form-region factory.
Namespace Microsoft.Office.Interop.Outlook

    Public Interface FormRegion
        ReadOnly Property Item As Object
        Sub Reflow()
    End Interface
End Namespace
