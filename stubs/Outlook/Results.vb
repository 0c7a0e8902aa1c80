' Stand-in for Outlook's Results (the hits of an AdvancedSearch): only named as a type.
Namespace Microsoft.Office.Interop.Outlook

    Public Class Results
    End Class
End Namespace
