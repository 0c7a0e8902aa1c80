' Builds reminder views and follow-up tasks from the folders of a sales store in Outlook.
' CheckReminders reads folder IDs from the registry. It filters the Account Contacts, Leads,
' Opportunities and account profile folders with one DASL query and fills a single ContactReminder
' grid, reusing the window held in a module field. CreateReminders uses a stricter query to turn
' the current user's contact and lead reminders into task items in the default Tasks folder. It
' then writes each task's EntryID into the contact's GovernmentIDNumber, so the IS NULL condition
' skips that contact on later runs.
Imports Microsoft.VisualBasic
Imports ADODB
Imports System
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Partial Module Mapping
    ''' <summary>
    ''' Kept across calls so CheckReminders can refill and re-show the same window instead of
    ''' opening another while it is visible.
    ''' </summary>
    Private myreminderswindow As ContactReminder
    ''' <summary>
    ''' Shared by both subs; each overwrites it with its own filter just before calling Restrict.
    ''' </summary>
    Private MySQL As String
    Public Sub CheckReminders()
        ' Any failed call, such as a missing folder or user property, is skipped and the next
        ' statement runs, so the grid can end up partly filled instead of an exception being
        ' raised.
        On Error Resume Next
        Dim ProfileFolderID As String
        Dim StoreID As String
        Dim UserName As String
        ' CreateSubKey opens the key or creates it empty; a missing value comes back as an empty
        ' string through Convert.ToString.
        Dim p As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ProfileFolderID = Convert.ToString(p.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(p.GetValue("SalesOutlookStoreID"))
        UserName = Convert.ToString(p.GetValue("UserName"))
        Dim FolderPath As String = Environment.GetEnvironmentVariable("APPDATA") + "\" + "SalesOutlook"
        p = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        Dim DisableWorkFlow As String = Convert.ToString(p.GetValue("DisableWorkFlow", "0"))
        ' Running count of rows added so far, plus one; the Leads, Opportunities and account
        ' passes use i - 1 as the next row index. Example: three contacts fill rows 0 to 2 and
        ' leave i at 4, so the first lead lands in row 3.
        Dim i As Double = 1
        Dim myPropertyAccessor As Microsoft.Office.Interop.Outlook.PropertyAccessor
        Dim strUrn As String = "urn:schemas:httpmail:messageflag"
        ' Store-qualified lookup of the profile folder; every other folder read here is reached
        ' from it by name.
        Dim myAccountProfileFolder As Folder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(ProfileFolderID, StoreID)
        ' A hidden window is dropped and replaced with a new ContactReminder, while a visible one
        ' is kept and refilled.
        If myreminderswindow.Visible = False Then
            myreminderswindow = Nothing
            myreminderswindow = New ContactReminder()
        End If
        Dim myAccountContacts As Folder = myAccountProfileFolder.Folders("Account Contacts")
        ' DASL filter reused for all four folders: the first MAPI named property must equal 1 and
        ' the second must be on or before today's date, written as a long date string by
        ' FormatDateTime.
        MySQL = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/8503000b"" = 1 AND ""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/85020040"" <='" + FormatDateTime(Now, vbLongDate) + "'"
        Dim myItems As Microsoft.Office.Interop.Outlook.Items
        myItems = myAccountContacts.Items.Restrict(MySQL)
        Dim myContact As ContactItem
        Dim myPost As PostItem
        ' Clearing first makes the row indexes start at 0, which the intIndex - 1 and i - 1
        ' arithmetic relies on.
        myreminderswindow.ContactReminders.Rows.Clear()
        myreminderswindow.ContactReminders.ClearSelection()
        'Lists Account Contact Reminders
        If TypeName(myItems) <> "Nothing" Then
            If myItems.Count > 0 Then
                ' Outlook collections are 1-based, hence intIndex - 1 for the grid row. Grid
                ' columns: 0 name, 1 reminder time, 2 source label, 3 EntryID, 4 message-flag
                ' text.
                For intIndex As Integer = 1 To myItems.Count
                    myContact = myItems(intIndex)
                    myPropertyAccessor = myContact.PropertyAccessor()
                    myreminderswindow.ContactReminders.Rows.Add()
                    myreminderswindow.ContactReminders.Rows(intIndex - 1).Cells(0).Value = myContact.FullName
                    myreminderswindow.ContactReminders.Rows(intIndex - 1).Cells(1).Value = myContact.ReminderTime
                    myreminderswindow.ContactReminders.Rows(intIndex - 1).Cells(2).Value = "Contact"
                    myreminderswindow.ContactReminders.Rows(intIndex - 1).Cells(3).Value = myContact.EntryID
                    myreminderswindow.ContactReminders.Rows(intIndex - 1).Cells(4).Value = myPropertyAccessor.GetProperty(strUrn)
                    i = i + 1
                Next
                ' The window is shown as soon as any source yields rows; later passes append more
                ' rows and refresh it.
                myreminderswindow.Refresh()
                myreminderswindow.Show()
                myreminderswindow.Activate()
                myPropertyAccessor = Nothing
            End If
        End If

        ' Lists Leads Reminders
        Dim myLeadsFolder As Folder = myAccountProfileFolder.Parent.Folders("Leads")
        ' Leads sits beside the profile folder, under its parent, not inside it.
        myItems = myLeadsFolder.Items.Restrict(MySQL)
        If TypeName(myItems) <> "Nothing" Then
            If myItems.Count > 0 Then
                For intIndex As Integer = 1 To myItems.Count
                    myContact = myItems(intIndex)
                    myPropertyAccessor = myContact.PropertyAccessor
                    myreminderswindow.ContactReminders.Rows.Add()
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(0).Value = myContact.FullName
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(1).Value = myContact.ReminderTime
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(2).Value = "Lead"
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(3).Value = myContact.EntryID
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(4).Value = myPropertyAccessor.GetProperty(strUrn)
                    i = i + 1
                Next
                myreminderswindow.Refresh()
                myreminderswindow.Show()
            End If
        End If

        ' Lists Account Opportunities
        Dim myOpFolder As Folder = myAccountProfileFolder.Folders("Opportunities")
        ' Opportunities is a subfolder of the profile folder; its items are read as post items.
        myItems = myOpFolder.Items.Restrict(MySQL)
        If TypeName(myItems) <> "Nothing" Then
            If myItems.Count > 0 Then
                For intIndex As Integer = 1 To myItems.Count
                    myPost = myItems(intIndex)
                    myPropertyAccessor = myPost.PropertyAccessor
                    myreminderswindow.ContactReminders.Rows.Add()
                    ' Post items have no FullName, so the display name comes from the Opportunity
                    ' Name user property.
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(0).Value = myPost.UserProperties.Item("Opportunity Name").Value
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(1).Value = myPost.ReminderTime
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(2).Value = "Opportunity"
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(3).Value = myPost.EntryID
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(4).Value = myPropertyAccessor.GetProperty(strUrn)
                    i = i + 1
                Next
                myreminderswindow.Refresh()
                myreminderswindow.Show()
            End If
        End If

        ' Lists Account Reminders
        Dim myAccount As Folder = myAccountProfileFolder
        ' Account items live directly in the profile folder; their name comes from the Account
        ' Name user property.
        myItems = myAccount.Items.Restrict(MySQL)
        If TypeName(myItems) <> "Nothing" Then
            If myItems.Count > 0 Then
                For intIndex As Integer = 1 To myItems.Count
                    myPost = myItems(intIndex)
                    myPropertyAccessor = myPost.PropertyAccessor
                    myreminderswindow.ContactReminders.Rows.Add()
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(0).Value = myPost.UserProperties.Item("Account Name").Value
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(1).Value = myPost.ReminderTime
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(2).Value = "Account"
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(3).Value = myPost.EntryID
                    myreminderswindow.ContactReminders.Rows(i - 1).Cells(4).Value = myPropertyAccessor.GetProperty(strUrn)
                    i = i + 1
                Next
                myreminderswindow.Refresh()
                myreminderswindow.Show()
            End If
        End If

        ' Marks reminder times earlier than 24 hours from now in red, overdue ones included.
        ' Example: at 10:00 on a Tuesday, a 09:00 Wednesday reminder turns red and an 11:00
        ' Wednesday one does not.
        For intUpdate As Integer = 0 To myreminderswindow.ContactReminders.Rows.Count - 1

            Dim ReminderDate As Date = myreminderswindow.ContactReminders.Rows(intUpdate).Cells(1).Value
            If ReminderDate < DateAdd(DateInterval.Day, 1, Now) Then
                myreminderswindow.ContactReminders.Rows(intUpdate).Cells(1).Style.ForeColor = System.Drawing.Color.Red
            End If
        Next
        ' Sorts rows from all four sources together by reminder time, earliest first; the red
        ' colour is set per cell before the sort, so it moves with its row.
        myreminderswindow.ContactReminders.Sort(myreminderswindow.ContactReminders.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    ''' <summary>
    ''' Creates up to ten tasks per pass, first for contacts and then for leads, that belong to the
    ''' current user and have no linked task yet, and links each contact to its new task.
    ''' </summary>
    Public Sub CreateReminders()
        On Error Resume Next
        Dim ProfileFolderID As String
        Dim StoreID As String
        Dim UserName As String
        Dim p As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ProfileFolderID = Convert.ToString(p.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(p.GetValue("SalesOutlookStoreID"))
        UserName = Convert.ToString(p.GetValue("UserName"))
        Dim FolderPath As String = Environment.GetEnvironmentVariable("APPDATA") + "\" + "SalesOutlook"
        p = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        Dim DisableWorkFlow As String = Convert.ToString(p.GetValue("DisableWorkFlow"))
        ' Workflow is switched off only when the value is exactly "1"; a missing value reads as
        ' empty and processing continues.
        If DisableWorkFlow = "1" Then Exit Sub
        Dim myAccountProfileFolder As Folder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(ProfileFolderID, StoreID)
        Dim myTask As TaskItem = Nothing
        Dim myAccountContacts As Folder = myAccountProfileFolder.Folders("Account Contacts")
        ' Keeps the first condition of the CheckReminders filter and adds three more.
        ' GovernmentIDNumber must be empty, meaning no task is linked yet. Account Manager must
        ' equal the registry UserName, with each ' doubled (O'Neil becomes O''Neil) so it stays
        ' inside the quoted literal. The date must be on or after today, the opposite direction to
        ' CheckReminders.
        MySQL = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/8503000b"" = 1 AND ""urn:schemas:contacts:governmentid"" IS NULL AND ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager"" = '" + Replace(UserName, "'", "''") + "' AND ""http://schemas.microsoft.com/mapi/id/{00062008-0000-0000-C000-000000000046}/85020040"" >='" + FormatDateTime(Now, vbLongDate) + "'"
        ' New tasks go to the session's default Tasks folder, not to the sales store.
        Dim myTaskFolder As Folder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks)
        Dim myItems As Microsoft.Office.Interop.Outlook.Items
        myItems = myAccountContacts.Items.Restrict(MySQL)
        Dim myContact As ContactItem
        Dim myPropertyAccessor As Microsoft.Office.Interop.Outlook.PropertyAccessor
        Dim strUrn As String = "urn:schemas:httpmail:messageflag"
        Dim urn As String
        Dim dateStartDate, dateDueDate As Date

        'Creates Contact Reminders
        If TypeName(myItems) <> "Nothing" Then
            Dim intCount As Integer = myItems.Count()
            If intCount > 0 Then
                ' Caps each run at ten items; the rest still match the IS NULL condition and are
                ' picked up by later runs.
                If intCount > 10 Then
                    intCount = 10
                End If
                ' Walks indexes from intCount down to 1, so the items processed are the first
                ' intCount of the restricted collection.
                For intIndex As Integer = intCount To 1 Step -1
                    myContact = myItems.Item(intIndex)
                    myPropertyAccessor = myContact.PropertyAccessor()
                    strUrn = "urn:schemas:httpmail:messageflag"
                    ' Reads the flag text and two task-schema named date properties from the
                    ' contact; they seed the task's subject, due date and start date.
                    urn = myPropertyAccessor.GetProperty(strUrn)
                    strUrn = "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81050040"
                    dateDueDate = myPropertyAccessor.GetProperty(strUrn)
                    strUrn = "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81040040"
                    dateStartDate = myPropertyAccessor.GetProperty(strUrn)
                    myTask = myTaskFolder.Items.Add("IPM.Task.SalesOutlookTask")
                    ' The copied user properties must exist on the custom task class and on the
                    ' contact; under On Error Resume Next, a missing one is skipped.
                    myTask.UserProperties.Item("AccountID").Value = myContact.UserProperties.Item("AccountID").Value
                    myTask.UserProperties.Item("ContactID").Value = myContact.UserProperties.Item("ContactID").Value
                    myTask.UserProperties.Item("NSAccountID").Value = myContact.UserProperties.Item("NSAccountID").Value
                    myTask.UserProperties.Item("NSContactID").Value = myContact.UserProperties.Item("NSContactID").Value
                    myTask.UserProperties.Item("Contact Name").Value = myContact.FullName
                    myTask.UserProperties.Item("Account Name").Value = myContact.CompanyName
                    myTask.UserProperties.Item("Team").Value = myContact.UserProperties.Item("Team").Value
                    myTask.UserProperties.Item("Account Manager").Value = myContact.UserProperties.Item("Account Manager").Value
                    myTask.UserProperties.Item("Alignment").Value = myContact.UserProperties.Item("Alignment").Value
                    myTask.DueDate = dateDueDate
                    myTask.StartDate = dateStartDate
                    myTask.ReminderTime = myContact.ReminderTime
                    myTask.ReminderSet = True
                    ' Subject format is "<flag text> - <company> , <full name>".
                    myTask.Subject = urn + " - " + myContact.CompanyName + " , " + myContact.FullName
                    ' Saving first gives the task an EntryID, which is then copied into its own
                    ' TaskID property and saved again by Close.
                    myTask.Save()
                    myTask.UserProperties.Item("TaskID").Value = myTask.EntryID
                    myTask.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                    ' With the task ID in GovernmentIDNumber, the contact fails the IS NULL test,
                    ' so later runs do not create a second task for it.
                    myContact.GovernmentIDNumber = myTask.EntryID
                    myContact.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                    myTask = Nothing
                Next
            End If
        End If

        Dim myLeadsFolder As Folder = myAccountProfileFolder.Parent.Folders("Leads")
        ' Stops before the lead pass unless the folder found under the profile folder's parent is
        ' named Leads.
        If myLeadsFolder.Name <> "Leads" Then Exit Sub
        myItems = Nothing
        ' Leads use the same query, so the same user, date and not-yet-linked conditions apply.
        myItems = myLeadsFolder.Items.Restrict(MySQL)
        'Creates Lead Reminders
        If TypeName(myItems) <> "Nothing" Then
            If myItems.Count > 0 Then
                Dim intCount As Integer = myItems.Count()
                If intCount > 10 Then
                    intCount = 10
                End If
                For intIndex As Integer = intCount To 1 Step -1
                    myContact = myItems.Item(intIndex)
                    strUrn = "urn:schemas:httpmail:messageflag"
                    myPropertyAccessor = myContact.PropertyAccessor()
                    urn = myPropertyAccessor.GetProperty(strUrn)
                    strUrn = "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81050040"
                    dateDueDate = myPropertyAccessor.GetProperty(strUrn)
                    strUrn = "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81040040"
                    dateStartDate = myPropertyAccessor.GetProperty(strUrn)
                    myTask = myTaskFolder.Items.Add("IPM.Task.SalesOutlookTask")
                    myTask.UserProperties.Item("AccountID").Value = myContact.UserProperties.Item("AccountID").Value
                    myTask.UserProperties.Item("ContactID").Value = myContact.UserProperties.Item("ContactID").Value
                    myTask.UserProperties.Item("NSAccountID").Value = myContact.UserProperties.Item("NSAccountID").Value
                    myTask.UserProperties.Item("NSContactID").Value = myContact.UserProperties.Item("NSContactID").Value
                    myTask.UserProperties.Item("Contact Name").Value = myContact.FullName
                    myTask.UserProperties.Item("Account Name").Value = myContact.CompanyName
                    myTask.UserProperties.Item("Team").Value = myContact.UserProperties.Item("Team").Value
                    myTask.UserProperties.Item("Account Manager").Value = myContact.UserProperties.Item("Account Manager").Value
                    myTask.UserProperties.Item("Alignment").Value = myContact.UserProperties.Item("Alignment").Value
                    myTask.DueDate = dateDueDate
                    myTask.StartDate = dateStartDate
                    myTask.ReminderTime = myContact.ReminderTime
                    myTask.ReminderSet = True
                    myTask.Subject = urn + " - " + myContact.CompanyName + " , " + myContact.FullName
                    ' Only lead tasks get this marker line appended to the body.
                    myTask.Body = myTask.Body + vbCrLf + "Created by Workflow."
                    myTask.Save()
                    myTask.UserProperties.Item("TaskID").Value = myTask.EntryID
                    myTask.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                    myContact.GovernmentIDNumber = myTask.EntryID
                    myContact.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olSave)
                    myTask = Nothing
                Next
            End If
        End If
        ' Drops the COM references held by the locals at the end of the run.
        myTask = Nothing
        myAccountContacts = Nothing
        myTaskFolder = Nothing
        myItems = Nothing
        myContact = Nothing
    End Sub

End Module
