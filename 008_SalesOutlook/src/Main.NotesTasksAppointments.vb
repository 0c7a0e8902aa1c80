' Pushes new Outlook notes, e-mails, tasks, appointments and transaction posts to the remote
' service through NSClient, and pushes recent Outlook edits back to remote tasks and appointments.
' Each Check method restricts a folder to items that carry an account or contact ID but no remote
' ID, uploads them, writes the returned ID into a user property and saves, which takes the item
' out of that filter on later runs. SearchTasks and SearchAppts collect the remote IDs of items
' changed in the last seven days, fetch the matching remote rows in one call, and send an update
' only where Outlook is newer and a field differs. Every method runs under On Error Resume Next,
' so a failing statement is skipped and execution carries on with the next one.
Imports NSClient
Imports System.ComponentModel
Imports System.IO
Imports System.Data.OleDb
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports System.Math
Imports MetroFramework

Partial Public Class Main
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Uploads notes that carry NSContactID but no NSNoteID. Items whose Type mentions e-mail go
    ''' through AddContactEmail with an attachment path and the contact's address; all others go
    ''' through AddContactNote.
    ''' </summary>
    Private Sub CheckContactNotes()
        On Error Resume Next
        CheckOutlook(Err.Description)
        'Check for new Notes
        Dim FilterString As String = "@SQL=(Not (" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSContactID" + Chr(34) + " Is NULL) And (" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSNoteID" + Chr(34) + " IS NULL))"
        Dim objNewNotes As Outlook.Items = Hostfolder.Folders("Notes").Items.Restrict(FilterString)

        ' With no matches the progress text is left untouched.
        If objNewNotes.Count = 0 Then Exit Sub

        ProcessText.Text = "Uploading Notes " + CStr(objNewNotes.Count)
        ProcessText.Refresh()
        ' DoEvents lets the form repaint the progress text during the long upload loop.
        Application.DoEvents()

        If objNewNotes.Count > 0 Then
            Dim PostItem As Outlook.PostItem = Nothing
            For Each PostItem In objNewNotes
                CheckOutlook(Err.Description)

                Dim NSAccountID As String = ""
                Dim NSNoteID As String = ""

                Dim Subject As String, Body As String

                ProcessText.Text = "Uploading Notes " & PostItem.UserProperties("Account Name").Value & " - " & PostItem.Subject
                ProcessText.Refresh()
                Application.DoEvents()

                Body = ""
                Body = PostItem.Body
                ' Body clean-up runs in this order: up to 3 characters becomes ".", over 4000 is
                ' cut to its first 3999, and a Nothing body is replaced by the subject last, so
                ' the subject wins. A 2-character body "ok" ends as "."; a 5000-character body
                ' ends at 3999.
                If Len(Body) <= 3 Then Body = "."
                If Len(Body) > 4000 Then Body = Mid(Body, 1, 3999)
                If TypeName(PostItem.Body) = "Nothing" Then Body = PostItem.Subject


                ' Matches "Email" or "E-mail" anywhere in the Type value, so "Sent Email" takes
                ' the e-mail branch.
                If InStr(PostItem.UserProperties("Type").Value, "Email") > 0 Or InStr(PostItem.UserProperties("Type").Value, "E-mail") > 0 Then


                    Dim EmailPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
                    Dim AttachmentPath As String = ""

                    Dim rkApp As Microsoft.Win32.RegistryKey
                    ' CreateSubKey opens the key under the current user, creating it if absent;
                    ' GetValue then returns "" when OneDrivePath is not stored.
                    rkApp = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")
                    Dim OneDriveRoot As String = ""
                    OneDriveRoot = rkApp.GetValue("OneDrivePath", "")
                    Dim myContact As Outlook.ContactItem

                    If OneDriveRoot <> "" Then
                        If PostItem.UserProperties("OneDriveAttachment").Value <> "" Then
                            ' The root and the stored relative path are joined with no separator
                            ' added, so one of them must supply the backslash.
                            AttachmentPath = OneDriveRoot & PostItem.UserProperties("OneDriveAttachment").Value
                            If System.IO.File.Exists(AttachmentPath) Then

                            Else
                                ' A OneDrive path that does not exist on disk is dropped, and the
                                ' e-mail is sent without an attachment.
                                AttachmentPath = ""
                            End If
                        End If

                    Else
                        Dim source As Outlook.Attachments
                        source = PostItem.Attachments
                        ' Without a OneDrive root, the first attachment is saved as
                        ' SalesOutlook.eml under APPDATA and, when that save works, that path
                        ' is sent. Outlook collections start at 1.
                        Err.Clear()
                        source.Item(1).SaveAsFile(EmailPath & "SalesOutlook.eml")

                        If Err.Number = 0 Then AttachmentPath = EmailPath & "SalesOutlook.eml"
                    End If

                    ' Looks up the contact by its ContactID in the Account Contacts folder; its
                    ' Email1Address is passed with the upload.
                    myContact = Hostfolder.Folders("Account Contacts").Items.Find("[ContactID] =" & Chr(39) & PostItem.UserProperties("ContactID").Value & Chr(39))

                    NSNoteID = NSClient.NSTrasactions.AddContactEmail(PostItem.UserProperties("NSContactID").Value,
                                                             PostItem.Subject, Body, PostItem.UserProperties("Type").Value,
                                                             PostItem.UserProperties("Activity Date").Value, AttachmentPath, myContact.Email1Address)

                    ' Storing the returned ID and saving removes the item from this method's
                    ' filter on the next run.
                    PostItem.UserProperties("NSNoteID").Value = NSNoteID
                    PostItem.Save()
                    myContact = Nothing
                    ' Deletes a file named from the subject under EmailPath; if none exists, the
                    ' error is passed over by On Error Resume Next.
                    Kill(EmailPath & PostItem.Subject & ".eml")

                Else
                    ' The non-e-mail branch cleans the body with different limits: it truncates
                    ' first, falls back to the subject, and only a result under 2 characters
                    ' becomes ".". Here "ok" is kept, and an empty subject with a Nothing body
                    ' gives ".".
                    Body = PostItem.Body
                    If Len(Body) > 4000 Then Body = Mid(Body, 1, 3999)
                    If TypeName(PostItem.Body) = "Nothing" Then Body = PostItem.Subject
                    If Len(Body) < 2 Then Body = "."

                    ' Sends both the account and the contact ID, so the note is linked to both
                    ' remotely.
                    NSNoteID = NSClient.NSTrasactions.AddContactNote(PostItem.UserProperties("NSAccountID").Value,
                                                             PostItem.Subject, Body, PostItem.UserProperties("Type").Value,
                                                             PostItem.UserProperties("Activity Date").Value, PostItem.UserProperties("NSContactID").Value)

                    PostItem.UserProperties("NSNoteID").Value = NSNoteID
                    PostItem.Save()

                End If


            Next
        End If

    End Sub


    ''' <summary>
    ''' Uploads notes that carry NSAccountID but no NSNoteID through AddNote, with contact and
    ''' opportunity IDs. A note holding both NSAccountID and NSContactID also matches
    ''' CheckContactNotes' filter; whichever method uploads it first writes NSNoteID and so removes
    ''' it from the other's filter.
    ''' </summary>
    Private Sub CheckNotes()
        On Error Resume Next
        CheckOutlook(Err.Description)
        'Check for new Notes
        Dim FilterString As String = "@SQL=(Not (" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID" & Chr(34) & " Is NULL) And " & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSNoteID" & Chr(34) & " IS NULL)"


        Dim objNewNotes As Outlook.Items = Hostfolder.Folders("Notes").Items.Restrict(FilterString)

        ' Under On Error Resume Next a failed Restrict leaves the variable Nothing, and this check
        ' stops before Count is read.
        If TypeName(objNewNotes) = "Nothing" Then Exit Sub

        ProcessText.Text = "Uploading Notes " + CStr(objNewNotes.Count)
        ProcessText.Refresh()
        Application.DoEvents()

        If objNewNotes.Count > 0 Then
            Dim PostItem As Outlook.PostItem = Nothing
            For Each PostItem In objNewNotes
                CheckOutlook(Err.Description)

                Dim NSAccountID As String = ""
                Dim NSNoteID As String = ""

                Dim Subject As String, Body As String

                Body = ""
                Body = PostItem.Body
                ' Same clean-up order as the contact-note e-mail branch: short bodies of 3
                ' characters or fewer become ".", then truncation to 3999, then the subject
                ' replaces a Nothing body.
                If Len(Body) <= 3 Then Body = "."
                If Len(Body) > 4000 Then Body = Mid(Body, 1, 3999)
                If TypeName(PostItem.Body) = "Nothing" Then Body = PostItem.Subject

                NSNoteID = NSClient.NSTrasactions.AddNote(PostItem.UserProperties("NSAccountID").Value,
                                                             PostItem.Subject, Body, PostItem.UserProperties("Type").Value,
                                                             PostItem.UserProperties("Activity Date").Value, PostItem.UserProperties("NSContactID").Value, PostItem.UserProperties("NSOppID").Value)

                PostItem.UserProperties("NSNoteID").Value = NSNoteID
                PostItem.Save()

            Next
        End If

    End Sub

    ''' <summary>
    ''' Uploads tasks from the default Tasks folder, not from Hostfolder, that carry NSAccountID but
    ''' no NSTaskID, sending dates, contact, status and percent complete.
    ''' </summary>
    Private Sub CheckTasks()
        On Error Resume Next

        Dim FilterString As String = "@SQL=(Not (" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID" + Chr(34) + " Is NULL) And " + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTaskID" & Chr(34) & " IS NULL)"

        Dim objNewTasks As Outlook.Items = Olapp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Restrict(FilterString)

        If TypeName(objNewTasks) = "Nothing" Then Exit Sub

        If objNewTasks.Count > 0 Then
            Dim objTask As Outlook.TaskItem = Nothing
            For Each objTask In objNewTasks

                Dim NSAccountID As String = ""

                Dim Subject As String, Body As String
                Dim NSTaskID As String = ""

                Body = ""
                Body = objTask.Body
                ' Truncation, subject fallback and the "." floor for results under 2 characters
                ' follow the non-e-mail note rules.
                If Len(Body) > 4000 Then Body = Mid(Body, 1, 3999)
                If TypeName(objTask.Body) = "Nothing" Then Body = objTask.Subject
                If Len(Body) < 2 Then Body = "."

                NSTaskID = NSClient.NSTrasactions.AddTaskContact(objTask.UserProperties("NSAccountID").Value,
                                                                     objTask.Subject, Body, objTask.StartDate, objTask.DueDate, objTask.UserProperties("NSContactID").Value,
                                                                     objTask.Status, objTask.Complete)

                ' The saved NSTaskID both excludes the task from later uploads and makes it a
                ' candidate for SearchTasks.
                objTask.UserProperties("NSTaskID").Value = NSTaskID
                objTask.Save()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Pushes recent Outlook task edits to the remote tasks. A first pass gathers every NSTaskID
    ''' for one batched fetch, and a second pass compares each Outlook task with the remote row
    ''' carrying the same ID.
    ''' </summary>
    Private Sub SearchTasks()
        On Error Resume Next

        ' The %last7days% macro on DAV:getlastmodified limits the search to tasks changed in the
        ' last seven days that already have a remote ID.
        Dim TaskSearchString As String = "@SQL=((NOT(" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTaskID" + Chr(34) + " IS NULL) AND %last7days(" + Chr(34) + "DAV:getlastmodified" + Chr(34) + ")%))"
        Dim objSearchTasks As Outlook.Items = Olapp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Restrict(TaskSearchString)

        ' Upper bound Count - 1 gives one slot per item; with zero items the bound is -1 and the
        ' array is empty.
        Dim arrTaskIDs(objSearchTasks.Count - 1) As String
        Dim taskcntr As Integer = 0
        For Each myItem As Outlook.TaskItem In objSearchTasks
            Dim NSTaskID As String = myItem.UserProperties("NSTaskID").Value
            arrTaskIDs(taskcntr) = NSTaskID
            taskcntr += 1
        Next

        Dim TaskSearchResponse As NSClient.com.netsuite.webservices.SearchResult
        ' The flag is declared once for the whole method and must be reset after each update, or
        ' one changed task would force updates for every later row.
        Dim UpdateTask As Boolean = False
        TaskSearchResponse = NSEntity.GetTaskByIdentityID(arrTaskIDs)
        Dim outlookStatus As String = "In Progress"
        ' The search result is turned into a table with a NetSuiteID column, which Select below
        ' filters row by row.
        Dim NSTasks = NSClient.NSTrasactions.processTaskSearchResponse(TaskSearchResponse, False)

        For Each myOutlookTask As Outlook.TaskItem In objSearchTasks
            CheckOutlook(Err.Description)
            Dim foundRows() As DataRow
            Dim searchString As String = ""
            Dim selectString As String = "NetSuiteID = '" & myOutlookTask.UserProperties("NSTaskID").Value & "'"
            Dim taskModified As String = ""
            Dim taskDueDate As String = ""
            Dim taskStartDate As String = ""
            Dim taskStatus As String = ""
            Dim taskTitle As String = ""

            foundRows = NSTasks.Select(selectString)

            For Each TaskRow As DataRow In foundRows
                ' A remote row is skipped unless the Outlook edit is more than 15 minutes newer.
                ' With remote Modified at 10:00, an Outlook change at 10:10 is skipped because
                ' 10:15 > 10:10, while one at 10:20 is compared.
                Dim tempdate As Date = CDate(TaskRow("Modified"))
                tempdate = tempdate.AddMinutes(15)
                If tempdate > myOutlookTask.LastModificationTime Then Continue For
                ' Each field comparison only raises the flag. Any single difference sends the full
                ' set of Outlook values below.
                If TaskRow("DueDate") <> myOutlookTask.DueDate Then
                    UpdateTask = True
                End If
                If TaskRow("StartDate") <> myOutlookTask.StartDate Then
                    UpdateTask = True
                End If
                If TaskRow("CompletedDate") <> myOutlookTask.DateCompleted Then
                    UpdateTask = True
                End If
                If TaskRow("Title") <> myOutlookTask.Subject Then
                    UpdateTask = True
                End If
                If TaskRow("Message") <> myOutlookTask.Body Then
                    UpdateTask = True
                End If


                ' Maps the Outlook status to one of three labels. Every status other than complete
                ' or not started is treated as "In Progress".
                If myOutlookTask.Status = Microsoft.Office.Interop.Outlook.OlTaskStatus.olTaskComplete Then
                    outlookStatus = "Completed"
                ElseIf myOutlookTask.Status = Microsoft.Office.Interop.Outlook.OlTaskStatus.olTaskNotStarted Then
                    outlookStatus = "Not Started"
                Else
                    outlookStatus = "In Progress"
                End If

                ' Remote status names are mapped to the same labels as outlookStatus so the two can
                ' be compared. Any other value stays unmapped, always differs, and forces an
                ' update.
                Dim nsStatus As String = TaskRow("Status")
                If nsStatus = "_notStarted" Then nsStatus = "Not Started"
                If nsStatus = "_completed" Then nsStatus = "Completed"
                If nsStatus = "_inProgress" Then nsStatus = "In Progress"

                If nsStatus <> outlookStatus Then
                    UpdateTask = True
                End If

                If UpdateTask = True Then
                    CheckOutlook(Err.Description)
                    ' Sends the Outlook values as a whole, including priority and the mapped
                    ' status, so the remote task takes Outlook's side on every compared field.
                    NSEntity.UpdateTaskSingle(myOutlookTask.UserProperties("NSTaskID").Value, myOutlookTask.DueDate, myOutlookTask.StartDate, myOutlookTask.DateCompleted, myOutlookTask.Subject,
                                                               myOutlookTask.Body, outlookStatus, myOutlookTask.SchedulePlusPriority)
                    UpdateTask = False
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Mirrors SearchTasks for calendar items with NSApptID. It compares start, end, title and body
    ''' with no status mapping, and applies the same 15-minute rule.
    ''' </summary>
    Private Sub SearchAppts()
        On Error Resume Next
        Dim ApptSearchString As String = "@SQL=((NOT(" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSApptID" + Chr(34) + " IS NULL) AND %last7days(" + Chr(34) + "DAV:getlastmodified" + Chr(34) + ")%))"

        Dim objSearchAppts As Outlook.Items = Olapp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Restrict(ApptSearchString)

        ' Sized the same way as the task array, so an empty calendar result gives an empty array.
        Dim arrApptIDs(objSearchAppts.Count - 1) As String

        Dim apptcntr As Integer = 0
        For Each myItem As Outlook.AppointmentItem In objSearchAppts
            Dim NSApptID As String = myItem.UserProperties("NSApptID").Value
            arrApptIDs(apptcntr) = NSApptID
            apptcntr += 1
        Next

        Dim ApptSearchResponse As NSClient.com.netsuite.webservices.SearchResult
        Dim UpdateAppt As Boolean = False
        ApptSearchResponse = NSEntity.GetApptByIdentityID(arrApptIDs)
        Dim NSAppts = NSClient.NSTrasactions.processApptSearchResponse(ApptSearchResponse, False)

        For Each myOutlookAppt As Outlook.AppointmentItem In objSearchAppts
            CheckOutlook(Err.Description)
            Dim foundRows() As DataRow
            Dim searchString As String = ""
            Dim selectString As String = "NetSuiteID = '" & myOutlookAppt.UserProperties("NSApptID").Value & "'"
            Dim ApptModified As String = ""
            Dim ApptDueDate As String = ""
            Dim ApptStartDate As String = ""
            Dim ApptStatus As String = ""
            Dim ApptTitle As String = ""

            foundRows = NSAppts.Select(selectString)

            For Each ApptRow As DataRow In foundRows
                Dim tempdate As Date = CDate(ApptRow("Modified"))
                tempdate = tempdate.AddMinutes(15)
                ' Skips the remote row unless the Outlook change is more than 15 minutes newer
                ' than the remote Modified value.
                If tempdate > myOutlookAppt.LastModificationTime Then Continue For
                If ApptRow("StartDate") <> myOutlookAppt.Start Then
                    UpdateAppt = True
                End If
                If ApptRow("EndDate") <> myOutlookAppt.End Then
                    UpdateAppt = True
                End If
                If ApptRow("Title") <> myOutlookAppt.Subject Then
                    UpdateAppt = True
                End If
                If ApptRow("Message") <> myOutlookAppt.Body Then
                    UpdateAppt = True
                End If

                If UpdateAppt = True Then
                    CheckOutlook(Err.Description)
                    NSEntity.UpdateApptSingle(myOutlookAppt.UserProperties("NSApptID").Value, myOutlookAppt.Start, myOutlookAppt.End, myOutlookAppt.Subject, myOutlookAppt.Body, myOutlookAppt.AllDayEvent)
                    ' Resetting the flag keeps one changed appointment from forcing updates for
                    ' the rows that follow.
                    UpdateAppt = False
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Uploads calendar items carrying NSAccountID but no NSApptID through AddEventContact, then
    ''' stores the returned NSApptID so SearchAppts can track later edits.
    ''' </summary>
    Private Sub CheckAppts()
        On Error Resume Next
        Dim FilterString As String = "@SQL=(Not (" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID" + Chr(34) + " Is NULL) And " + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSApptID" & Chr(34) & " Is NULL)"

        Dim objNewAppts As Outlook.Items = Olapp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Restrict(FilterString)

        If TypeName(objNewAppts) = "Nothing" Then Exit Sub

        If objNewAppts.Count > 0 Then
            Dim objAppt As Outlook.AppointmentItem = Nothing
            For Each objAppt In objNewAppts

                Dim NSAccountID As String = ""

                Dim Subject As String, Body As String
                Dim NSApptID As String = ""

                Body = ""
                Body = objAppt.Body
                ' Same truncation, subject fallback and "." floor as CheckTasks.
                If Len(Body) > 4000 Then Body = Mid(Body, 1, 3999)
                If TypeName(objAppt.Body) = "Nothing" Then Body = objAppt.Subject
                If Len(Body) < 2 Then Body = "."


                NSApptID = NSClient.NSTrasactions.AddEventContact(objAppt.UserProperties("NSAccountID").Value,
                                                                     objAppt.Subject, Body, objAppt.Start, objAppt.End, objAppt.UserProperties("NSContactID").Value,
                                                                     objAppt.AllDayEvent, objAppt.Location, objAppt.AllDayEvent)

                objAppt.UserProperties("NSApptID").Value = NSApptID
                objAppt.Save()

            Next
        End If

    End Sub

    ''' <summary>
    ''' Links transaction posts that have an account but no NSTXID to a remote sales order found by
    ''' customer and the post's received time.
    ''' </summary>
    Private Sub CheckTransactions()
        On Error Resume Next
        Dim FilterString As String = "@SQL=(Not (" + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID" + Chr(34) + " Is NULL) And " + Chr(34) + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTXID" & Chr(34) & " IS NULL)"
        Dim objNewTransactions As Outlook.Items = Hostfolder.Folders("NS Transactions").Items.Restrict(FilterString)

        If TypeName(objNewTransactions) = "Nothing" Then Exit Sub

        If objNewTransactions.Count > 0 Then
            Dim PostItem As Outlook.PostItem = Nothing
            For Each PostItem In objNewTransactions
                Dim tempNSTXID As String = ""
                Dim salesOrderRecord As NSClient.com.netsuite.webservices.SalesOrder
                ' Collects the same account's posts marked as sales orders, so the IDs already
                ' linked can be passed to the search.
                Dim objItems As Outlook.Items = Hostfolder.Folders("NS Transactions").Items.Restrict("[AccountID]=" & Chr(39) & PostItem.UserProperties("AccountID").Value & Chr(39) & " And [NSTransaction] =" & Chr(39) & "Sales Order" & Chr(39))
                For Each objItem As Outlook.PostItem In objItems
                    ' IDs are joined with no separator, so "12" and "34" give "1234".
                    tempNSTXID = tempNSTXID & objItem.UserProperties("NSTXID").Value
                Next
                salesOrderRecord = NSClient.NSTrasactions.SearchSOByCustomer(PostItem.UserProperties("NSAccountID").Value, PostItem.ReceivedTime, tempNSTXID)

                ' With no sales order found the post is left unchanged, so it still matches the
                ' filter and is tried again on the next run.
                If TypeName(salesOrderRecord) <> "Nothing" Then
                    PostItem.UserProperties("NSTXID").Value = salesOrderRecord.internalId
                    PostItem.UserProperties("TSDate").Value = salesOrderRecord.tranDate
                    PostItem.UserProperties("TSAmount").Value = salesOrderRecord.total
                    PostItem.UserProperties("TSStatus").Value = salesOrderRecord.status
                    PostItem.Save()
                End If

            Next
        End If

    End Sub

End Class
