''' <summary>
''' Asks for the name the document is filed under: Text1 holds the name (the callers fill in the
''' document's name); OK stores it in gFileName, which the callers read after the dialog.
''' </summary>
Public Class frmDocInfo
    Inherits System.Windows.Forms.Form

    Public WithEvents Text1 As New TextBox With {.Name = "Text1", .Left = 12, .Top = 32, .Width = 320}
    Public WithEvents cmdOK As New Button With {.Name = "cmdOK", .Text = "OK", .Left = 176, .Top = 64, .DialogResult = DialogResult.OK}
    Public WithEvents cmdCancel As New Button With {.Name = "cmdCancel", .Text = "Cancel", .Left = 257, .Top = 64, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Document Name"
        ClientSize = New Size(344, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        Controls.Add(New Label With {.Text = "Save the document in SalesOutlook as:", .Left = 12, .Top = 10, .AutoSize = True})
        Controls.AddRange({Text1, cmdOK, cmdCancel})
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        gFileName = Text1.Text
    End Sub
End Class
