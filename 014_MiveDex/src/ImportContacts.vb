' The window the ribbon's Import Contacts button opens (Ribbon2.ButtonClick.vb). No file of the project holds
' it and no caller says what it imports, so it is an empty window of that name: the job ends here.
Public Class ImportContacts
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = "Import Contacts"
    End Sub
End Class
