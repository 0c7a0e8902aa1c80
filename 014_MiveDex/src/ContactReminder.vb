''' <summary>
''' Shows Outlook items listed in the ContactReminders grid and lets the user open, snooze or
''' dismiss them. Each handler reads the item's Outlook entry ID from the fourth cell (index 3) of a
''' row, resolves it through the add-in's session with GetItemFromID, and acts on the returned item.
''' After snoozing or dismissing, it saves each item and then calls CheckReminders once, after the
''' loop. Errors are ignored throughout.
''' </summary>
Public Class ContactReminder

    Private Sub ContactReminder_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ContactReminders_DoubleClick(sender As Object, e As EventArgs) Handles ContactReminders.DoubleClick
        ' With On Error Resume Next, a row whose ID does not resolve skips display and the loop
        ' moves on to the next selected row.
        On Error Resume Next
        Dim Iitemscount As Integer = ContactReminders.SelectedRows.Count
        Dim Items As Object
        For Each Items In ContactReminders.SelectedRows
            Dim MyItem As Object
            ' Column index 3 holds the Outlook entry ID; every handler here relies on that column
            ' order.
            MyItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(Items.Cells.Item(3).Value.ToString,)
            MyItem.display()
        Next Items
    End Sub

    Private Sub ContactReminders_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles ContactReminders.CellDoubleClick
        On Error Resume Next
        Dim Iitemscount As Integer = ContactReminders.SelectedRows.Count
        Dim Items As Object
        For Each Items In ContactReminders.SelectedRows
            Dim MyItem As Object
            MyItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(Items.Cells.Item(3).Value.ToString,)
            MyItem.display()
        Next Items
    End Sub

    Private Sub SnoozeButton_Click(sender As Object, e As EventArgs) Handles SnoozeButton.Click
        On Error Resume Next
        Dim Items As Object
        For Each Items In ContactReminders.SelectedRows
            Dim MyItem As Object
            MyItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(Items.Cells.Item(3).Value.ToString,)
            ' The combo text must match one of these labels exactly; any other text leaves
            ' ReminderTime unchanged, but the item is still saved. The offset counts from the
            ' current reminder time, not from now.
            Select Case SnoozeTime.Text
                Case "1 day"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 1, MyItem.ReminderTime)
                Case "2 days"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 2, MyItem.ReminderTime)
                Case "3 days"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 3, MyItem.ReminderTime)
                Case "4 days"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 4, MyItem.ReminderTime)
                Case "5 days"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 5, MyItem.ReminderTime)
                Case "1 week"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 7, MyItem.ReminderTime)
                Case "2 weeks"
                    MyItem.ReminderTime = DateAdd(DateInterval.Day, 14, MyItem.ReminderTime)
                Case "1 month"
                    ' DateAdd clamps month ends: a reminder on 31 January plus "1 month" becomes
                    ' the last day of February.
                    MyItem.ReminderTime = DateAdd(DateInterval.Month, 1, MyItem.ReminderTime)
                Case "2 months"
                    MyItem.ReminderTime = DateAdd(DateInterval.Month, 2, MyItem.ReminderTime)
            End Select
            MyItem.Save()
            MyItem = Nothing
        Next
        ' CheckReminders runs once, after every selected item has been saved.
        CheckReminders()
    End Sub

    Private Sub DismIssButton_Click(sender As Object, e As EventArgs) Handles DismIssButton.Click
        On Error Resume Next
        Dim Items As Object
        For Each Items In ContactReminders.SelectedRows
            Dim MyItem As Object
            MyItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(Items.Cells.Item(3).Value.ToString)
            ' Dismissing moves the reminder to the fixed date 1/1/4501 rather than deleting the
            ' item or clearing its reminder.
            MyItem.ReminderTime = #1/1/4501#
            MyItem.Save()
            MyItem = Nothing
        Next
        CheckReminders()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next

        Dim res As Integer
        res = MsgBox("Are you sure you want to Dismiss All Items?", MsgBoxStyle.YesNo, "SalesOutlook")
        If res = vbYes Then
            Dim Items As Object
            ' Unlike DismIssButton, this loops over every row in the grid, not only the selected
            ' ones, and only after the user answers Yes.
            For Each Items In ContactReminders.Rows
                Dim MyItem As Object
                MyItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(Items.Cells.Item(3).Value.ToString)
                MyItem.ReminderTime = #1/1/4501#
                MyItem.Save()
                MyItem = Nothing
            Next

            CheckReminders()
        End If

    End Sub
End Class
