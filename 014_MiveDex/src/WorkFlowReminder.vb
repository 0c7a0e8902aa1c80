' Lets the user act on Outlook task items listed in the ContactReminders grid, where cell index 5
' of each row holds the entry ID used to fetch the TaskItem from the Outlook session. Sending
' passes the task's subject, its ContactID, Inquiry ID and Inquiry Name properties and its
' ReminderPlaySound flag to Mapping.SendEmailTemplate, and completes the task only when that
' returns True. Snoozing moves the due date forward, and dismissing marks the task complete. The
' all-rows handlers ask for Yes/No confirmation first, while the others act only on selected rows.
' Each handler calls Mapping.CheckforSalesWorkflow after its items are saved.
Imports Microsoft.Office.Interop

Public Class WorkFlowReminder

    ''' <summary>
    ''' Sends for every grid row after confirmation, pacing the sends in batches.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles RunAll.Click
        ' With On Error Resume Next, a failing statement is skipped and execution continues, so
        ' one bad row does not end the loop.
        On Error Resume Next
        Dim msgstate As Int32
        msgstate = MsgBox("Are you sure you want to Send all Emails?", vbYesNo, "SalesOutlook")
        If msgstate = vbYes Then
            Dim i As Integer = 0

            For Each row In ContactReminders.Rows
                Dim emailItem As Outlook.TaskItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(row.Cells.Item(5).Value.ToString)
                Dim MailSent As Boolean = False
                ' i counts only successful sends, so with 45 successes in a row the thread sleeps
                ' 60000 ms before the 21st and the 41st sends, then the count restarts at 0.
                If i = 20 Then
                    Threading.Thread.Sleep(60000)
                    i = 0
                End If
                MailSent = Mapping.SendEmailTemplate(emailItem.Subject, emailItem.UserProperties("ContactID").Value, emailItem.UserProperties("Inquiry ID").Value, emailItem.UserProperties("Inquiry Name").Value, emailItem.ReminderPlaySound)
                ' A failed send leaves the task open, so a later run can pick it up again.
                If MailSent = True Then
                    emailItem.MarkComplete()
                    emailItem.Save()
                    i = i + 1
                End If
                MailSent = False
                emailItem = Nothing
            Next
            Mapping.CheckforSalesWorkflow()

        End If
    End Sub

    Private Sub SnoozeButton_Click(sender As Object, e As EventArgs) Handles SnoozeButton.Click
        On Error Resume Next
        For Each row In ContactReminders.SelectedRows
            Dim emailItem As Outlook.TaskItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(row.Cells.Item(5).Value.ToString)
            ' The text must match a case exactly. Any other text leaves DueDate unchanged, but the
            ' item is still saved.
            Select Case SnoozeTime.Text
                Case "1 day"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 1, emailItem.DueDate)
                Case "2 days"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 2, emailItem.DueDate)
                Case "3 days"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 3, emailItem.DueDate)
                Case "4 days"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 4, emailItem.DueDate)
                Case "5 days"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 5, emailItem.DueDate)
                Case "1 week"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 7, emailItem.DueDate)
                Case "2 weeks"
                    emailItem.DueDate = DateAdd(DateInterval.Day, 14, emailItem.DueDate)
                Case "1 month"
                    ' DateAdd with a month interval clamps to the month's last day, so 31 January
                    ' plus one month gives the end of February.
                    emailItem.DueDate = DateAdd(DateInterval.Month, 1, emailItem.DueDate)
                Case "2 months"
                    emailItem.DueDate = DateAdd(DateInterval.Month, 2, emailItem.DueDate)
            End Select
            emailItem.Save()
            emailItem = Nothing
        Next
        Mapping.CheckforSalesWorkflow()
    End Sub

    ''' <summary>
    ''' Completes the selected tasks without sending anything.
    ''' </summary>
    Private Sub DismIssButton_Click(sender As Object, e As EventArgs) Handles DismIssButton.Click
        On Error Resume Next
        For Each row In ContactReminders.SelectedRows
            Dim emailItem As Outlook.TaskItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(row.Cells.Item(5).Value.ToString)
            emailItem.MarkComplete()
            emailItem.Save()
            emailItem = Nothing
        Next
        Mapping.CheckforSalesWorkflow()
    End Sub

    ''' <summary>
    ''' Completes every listed task without sending, after confirmation.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next
        Dim msgstate As Int32
        msgstate = MsgBox("Are you sure you want to Dismiss All Items?", vbYesNo, "SalesOutlook")
        If msgstate = vbYes Then
            For Each Row In ContactReminders.Rows
                Dim emailItem As Outlook.TaskItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(Row.Cells.Item(5).Value.ToString)
                emailItem.MarkComplete()
                emailItem.Save()
                emailItem = Nothing
            Next
            Mapping.CheckforSalesWorkflow()
        End If
    End Sub

    ''' <summary>
    ''' Runs the same send-then-complete step as RunAll, but only for selected rows and without the
    ''' pause between batches.
    ''' </summary>
    Private Sub Run_Click(sender As Object, e As EventArgs) Handles Run.Click
        On Error Resume Next
        For Each row In ContactReminders.SelectedRows
            Dim emailItem As Outlook.TaskItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(row.Cells.Item(5).Value.ToString)
            Dim MailSent As Boolean = False
            MailSent = Mapping.SendEmailTemplate(emailItem.Subject, emailItem.UserProperties("ContactID").Value, emailItem.UserProperties("Inquiry ID").Value, emailItem.UserProperties("Inquiry Name").Value, emailItem.ReminderPlaySound)
            If MailSent = True Then
                emailItem.MarkComplete()
                emailItem.Save()
            End If
            MailSent = False
            emailItem = Nothing
        Next
        Mapping.CheckforSalesWorkflow()
    End Sub

    ''' <summary>
    ''' Clicking cell content has no effect.
    ''' </summary>
    Private Sub ContactReminders_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ContactReminders.CellContentClick

    End Sub
End Class
