' Stands in for Word's Document (Microsoft.Office.Interop.Word): Word as a plain host. A document
' made with New is an empty, unsaved one; nothing is rendered.
Namespace Microsoft.Office.Interop.Word
    Public Class Document
    End Class
End Namespace
