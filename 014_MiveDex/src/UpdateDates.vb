' The "Set Dates Utility" the settings window opens: a date and whether every item gets it; Update asks for the folder
' (UpdateDateForAllItems picks it) and stamps its items.
Public Class UpdateDates
    Inherits System.Windows.Forms.Form

    Friend WithEvents DateTimePicker1 As New DateTimePicker With {.Name = "DateTimePicker1", .Location = New Point(12, 12), .Width = 200}
    Friend WithEvents CheckBox1 As New CheckBox With {.Name = "CheckBox1", .Text = "All items", .Location = New Point(12, 44), .Width = 200}
    Friend WithEvents UpdateButton As New Button With {.Name = "UpdateButton", .Text = "Update", .Location = New Point(12, 76)}

    Public Sub New()
        Text = "Set Dates"
        ClientSize = New Size(230, 112)
        Controls.AddRange({DateTimePicker1, CheckBox1, UpdateButton})
    End Sub

    Private Sub UpdateButton_Click(sender As Object, e As EventArgs) Handles UpdateButton.Click
        Mapping.UpdateDateForAllItems(DateTimePicker1.Value, CheckBox1.Checked)
    End Sub
End Class
