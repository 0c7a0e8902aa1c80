' Picks the mail store an e-mail blast is sent from (EmailBlast, "Send from"): the session's
' stores by name; OK keeps the choice in Mapping.SelectedEmailProfile.
Public Class SelectStore
    Inherits System.Windows.Forms.Form

    Friend WithEvents StoreList As New ListBox With {.Dock = DockStyle.Fill}
    Friend WithEvents OK_Button As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}

    Public Sub New()
        Me.Text = "Select Store"
        Me.Controls.Add(StoreList)
        Me.Controls.Add(OK_Button)
        For Each s As Microsoft.Office.Interop.Outlook.Store In Globals.JalviLin_AddIn.Application.Session.Stores
            StoreList.Items.Add(s.DisplayName)
        Next
        If StoreList.Items.Count > 0 Then StoreList.SelectedIndex = 0
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If StoreList.SelectedItem IsNot Nothing Then Mapping.SelectedEmailProfile = StoreList.SelectedItem.ToString()
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
