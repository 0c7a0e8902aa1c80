Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The background jobs: each test adds or changes an item in the add-in's mailbox and
' reads what the handler the add-in hooked at start-up made of it. Same add-in as AddInTests.
Partial Public Class AddInTests
    Private Const OptionsSO As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook"
    Private Const OptionsJL As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin"

    Private ReadOnly Property Session As Outlook.NameSpace
        Get
            Return F.Host.Application.Session
        End Get
    End Property

    ' the add-in's runaway counter for task changes (Mapping module, Friend)
    Private Property RunAwayTasks As Integer
        Get
            Return CInt(F.AddIn.GetType().Assembly.GetType("MiveDex.Mapping").GetField("RunAwayTasks").GetValue(Nothing))
        End Get
        Set(value As Integer)
            F.AddIn.GetType().Assembly.GetType("MiveDex.Mapping").GetField("RunAwayTasks").SetValue(Nothing, value)
        End Set
    End Property

    Private Function CrmFolder(id As String) As Outlook.Folder
        Return Session.GetFolderFromID(id)
    End Function

    ' the options the folder finder and the settings window write under both product keys
    Private Shared Sub Options(ParamArray pairs As String())
        For i = 0 To pairs.Length - 1 Step 2
            AddInFixture.Key(OptionsSO).SetValue(pairs(i), pairs(i + 1))
            AddInFixture.Key(OptionsJL).SetValue(pairs(i), pairs(i + 1))
        Next
    End Sub

    ' the contact sync boxes of the settings window write under the JalviLin key only
    Private Shared Sub ContactSync(ParamArray pairs As String())
        For i = 0 To pairs.Length - 1 Step 2
            AddInFixture.Key(OptionsSO).SetValue(pairs(i), "0")
            AddInFixture.Key(OptionsJL).SetValue(pairs(i), pairs(i + 1))
        Next
    End Sub

    Private Shared Sub CrmDatabaseChosen()
        Options("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        AddInFixture.Key(OptionsJL).SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
    End Sub

    Private Function AccountContact(name As String, email As String, contactId As String) As Outlook.ContactItem
        Dim c As Outlook.ContactItem = CrmFolder("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
        c.FullName = name
        c.Email1Address = email
        c.CompanyName = "Acme"
        c.UserProperties("ContactID").Value = contactId
        c.UserProperties("AccountID").Value = "A-" & contactId
        c.Save()
        Return c
    End Function

    Private Function NotesWithNoteID(folderId As String, entryId As String) As Outlook.PostItem()
        Return CrmFolder(folderId).Items.Cast(Of Object)().OfType(Of Outlook.PostItem)().
            Where(Function(p) Convert.ToString(p.UserProperties("NoteID")?.Value) = entryId).ToArray()
    End Function

    Private Function InboxMail(subject As String, from As String, body As String) As Outlook.MailItem
        Dim mail As Outlook.MailItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add("IPM.Note")
        mail.Subject = subject
        mail.Body = body
        mail.SenderEmailAddress = from
        mail.SenderEmailType = "SMTP"
        mail.SenderName = from
        mail.To = "me@example.com"
        mail.UnRead = True
        mail.Save()
        Return mail
    End Function

    ' a mail from an account contact, once read, is filed as an "Email (Received)"
    ' note in Email with the contact's fields and the mail's EntryID; read again, it is not filed
    ' twice; mail from an unknown sender is not filed.
    <Fact>
    Public Sub ReadMailFromAContactIsFiledOnce()
        CrmDatabaseChosen()
        Options("AutoFileEmails", "1")
        AccountContact("Rita Read", "rita@acme.example", "C-RITA")
        Dim mail = InboxMail("Order 42", "rita@acme.example", "Please ship.")
        Dim stranger = InboxMail("Hello", "nobody@else.example", "Hi.")
        Assert.Empty(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID))
        mail.UnRead = False
        mail.Save()
        Dim notes = NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID)
        Assert.Single(notes)
        Assert.Equal("Email (Received)", notes(0).UserProperties("Type").Value)
        Assert.Equal("C-RITA", notes(0).UserProperties("ContactID").Value)
        Assert.Equal("Rita Read", notes(0).UserProperties("Contact Name").Value)
        Assert.Equal("SO Auto Filed", mail.BillingInformation)
        mail.UnRead = True
        mail.Save()
        mail.UnRead = False
        mail.Save()
        Assert.Single(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID))
        stranger.UnRead = False
        stranger.Save()
        Assert.Empty(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", stranger.EntryID))
    End Sub

    ' The same in the alternate inbox (hooked at start-up from the folder the settings window keeps): a
    ' read mail from an account contact is filed.
    <Fact>
    Public Sub ReadMailInTheAlternateInboxIsFiled()
        CrmDatabaseChosen()
        Options("AutoFileEmails", "1")
        AccountContact("Alma Alt", "alma@acme.example", "C-ALMA")
        Dim mail As Outlook.MailItem = InboxMail("Order 43", "alma@acme.example", "Ship it.").Move(Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Folders("Sales Inbox"))
        mail.UnRead = False
        mail.Save()
        Assert.Equal("C-ALMA", NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID).Single().UserProperties("ContactID").Value)
    End Sub

    ' a licence mail updates the demo setup post with the customer, key parts and seats it
    ' carries, and a confirmation goes to the vendor. (Only what the mail says is copied; no key is
    ' made or checked here.)
    <Fact>
    Public Sub LicenceMailUpdatesTheSetupPostAndConfirms()
        CrmDatabaseChosen()
        Options("AutoFileEmails", "0")
        Dim root = CrmFolder("FACCOUNTPROFILES000000000000000000000000").Parent
        Dim setup As Outlook.PostItem = root.Items.Add("IPM.Post.SalesOutlookSetup")
        For Each name In {"Account Name", "License Key 1", "License Key 2", "Number of users", "License Key Web1", "License Key Web2", "Team"}
            setup.UserProperties.Add(name, Outlook.OlUserPropertyType.olText)
        Next
        setup.UserProperties("Account Name").Value = "SalesOutlook Demo"
        setup.UserProperties("Team").Value = "East"
        setup.Save()
        Dim mail = InboxMail("LICENSE: SalesOutlook - Acme", "orders@vendor.example",
            "Customer Name: Acme Corp" & vbCr & vbLf & "License Key: PART1-PART2" & vbCr & vbLf & "Number of users: 5" & vbCr & vbLf &
            "64 License Key: WEBPART" & vbCr & vbLf & "Expiration Date: 12/31/2030" & vbCr & vbLf)
        mail.UnRead = False
        mail.Save()
        Assert.Equal("Acme Corp", setup.UserProperties("Account Name").Value)
        Assert.Equal("PART1", setup.UserProperties("License Key 1").Value)
        Assert.Equal("PART2", setup.UserProperties("License Key 2").Value)
        Assert.Equal("5", setup.UserProperties("Number of users").Value)
        Assert.Equal("WEBPART", setup.UserProperties("License Key Web1").Value)
        Assert.Equal("12/31/2030", setup.UserProperties("License Key Web2").Value)
        Dim sent = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Cast(Of Outlook.MailItem)().
            Single(Function(m) m.Subject.StartsWith("License key updated for") AndAlso m.Subject.EndsWith(" Acme Corp"))
        Assert.Equal("license@vendor.example", sent.To)
        Assert.Contains("East", sent.Body)
    End Sub

    ' a task the user makes in its window (which the add-in gives the CRM fields) for a contact,
    ' then Save & Close
    Private Function CrmTask(subject As String, contactId As String) As Outlook.TaskItem
        Dim task As Outlook.TaskItem = F.Host.Application.CreateItem(Outlook.OlItemType.olTaskItem)
        task.Display()
        task.Subject = subject
        task.UserProperties("ContactID").Value = contactId
        task.UserProperties("Contact Name").Value = "Tom Task"
        CType(task.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olSave)
        Return task
    End Function

    Private Function InFolder(id As String, field As String, value As String) As Object()
        Return CrmFolder(id).Items.Cast(Of Object)().Where(Function(i) Convert.ToString(i.UserProperties(field)?.Value) = value).ToArray()
    End Function

    ' a new task for a contact is filed as a "Task" note and copied once to Global Tasks,
    ' both carrying its EntryID (TaskID / NoteID); the task is marked filed.
    <Fact>
    Public Sub NewTaskIsFiledAndCopiedToGlobalTasks()
        CrmDatabaseChosen()
        Dim task = CrmTask("Call back", "C-TOM")
        Dim note = InFolder("FACCNOTES0000000000000000000000000000000", "NoteID", task.EntryID).Cast(Of Outlook.PostItem)().Single()
        Assert.Equal("Task", note.UserProperties("Type").Value)
        Assert.Equal("C-TOM", note.UserProperties("ContactID").Value)
        Assert.Equal("SO Auto Filed", task.BillingInformation)
        Dim copy = InFolder("FGLOBALTASKS0000000000000000000000000000", "TaskID", task.EntryID).Cast(Of Outlook.TaskItem)().Single()
        Assert.Equal("Call back", copy.Subject)
    End Sub

    ' a task of the CRM task form is replaced by a standard task with its fields, which is
    ' filed once as a note and copied once to Global Tasks (the replaced one neither).
    <Fact>
    Public Sub CrmFormTaskIsReplacedAndFiledOnce()
        CrmDatabaseChosen()
        Dim tasks = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
        Dim task As Outlook.TaskItem = tasks.Items.Add("IPM.Task.SalesOutlookTask")
        task.Subject = "Send brochure"
        task.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText).Value = "C-TOM"
        task.Save()
        Dim standard = tasks.Items.Cast(Of Outlook.TaskItem)().Single(Function(t) t.Subject = "Send brochure")
        Assert.Equal("IPM.Task", standard.MessageClass)
        Assert.Equal("C-TOM", standard.UserProperties("ContactID").Value)
        For Each folder In {"FACCNOTES0000000000000000000000000000000", "FGLOBALTASKS0000000000000000000000000000"}
            Assert.Single(CrmFolder(folder).Items.Cast(Of Object)().Where(Function(i) CStr(i.Subject) = "Send brochure"))
        Next
    End Sub

    ' a changed task updates its note and replaces its Global Tasks copy (one copy stays);
    ' past the runaway limit a change is left alone until the five-minute pass resets the counter.
    <Fact>
    Public Sub ChangedTaskIsSyncedUntilTheRunawayGuardStops()
        RunAwayTasks = 0 ' the count the five-minute pass starts from: other tests' task changes add to it
        CrmDatabaseChosen()
        Dim task = CrmTask("Quote", "C-TOM")
        task.Subject = "Quote sent"
        task.Save()
        Assert.Equal("Quote sent", InFolder("FGLOBALTASKS0000000000000000000000000000", "TaskID", task.EntryID).Cast(Of Outlook.TaskItem)().Single().Subject)
        Assert.Equal("Quote sent", InFolder("FACCNOTES0000000000000000000000000000000", "NoteID", task.EntryID).Cast(Of Outlook.PostItem)().Single().Subject)
        RunAwayTasks = 31
        Try
            task.Subject = "Quote accepted"
            task.Save()
            Assert.Equal("Quote sent", InFolder("FGLOBALTASKS0000000000000000000000000000", "TaskID", task.EntryID).Cast(Of Outlook.TaskItem)().Single().Subject)
        Finally
            RunAwayTasks = 0
        End Try
    End Sub

    ' a changed CRM appointment for a contact gets an "Appointment" note and a copy in
    ' Global Calendar with its changes.
    <Fact>
    Public Sub ChangedAppointmentIsSyncedToGlobalCalendar()
        CrmDatabaseChosen()
        Dim appt As Outlook.AppointmentItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Add("IPM.Appointment.SalesOutlookAppt")
        appt.Subject = "Demo"
        appt.Start = #2030-03-01 10:00#
        appt.End = #2030-03-01 11:00#
        appt.UserProperties("ContactID").Value = "C-ANN"
        appt.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText).Value = appt.EntryID
        appt.Save()
        appt.Location = "Room 2"
        appt.Save()
        Assert.Equal("Appointment", InFolder("FACCNOTES0000000000000000000000000000000", "NoteID", appt.EntryID).Cast(Of Outlook.PostItem)().Single().UserProperties("Type").Value)
        Dim copy = InFolder("FGLOBALCALENDAR0000000000000000000000000", "ApptID", appt.EntryID).Cast(Of Outlook.AppointmentItem)().Single()
        Assert.Equal("Room 2", copy.Location)
        Assert.Equal(#2030-03-01 10:00#, copy.Start)
    End Sub

    ' with contact sync (PDAContactSync) on, a new account contact gets a copy in the personal Contacts.
    <Fact>
    Public Sub NewAccountContactIsCopiedToPersonalContacts()
        CrmDatabaseChosen()
        ContactSync("PDAContactSync", "1", "SyncAllContacts", "1")
        Try
            AccountContact("Paul Personal", "paul@acme.example", "C-PAUL")
            Dim copy = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Items.Cast(Of Outlook.ContactItem)().Single(Function(c) c.FullName = "Paul Personal")
            Assert.Equal("paul@acme.example", copy.Email1Address)
            Assert.Single(CrmFolder("FACCACCOUNTCONTACTS000000000000000000000").Items.Cast(Of Outlook.ContactItem)().Where(Function(c) c.FullName = "Paul Personal"))
        Finally
            ContactSync("PDAContactSync", "0", "SyncAllContacts", "0")
        End Try
    End Sub

    ' with contact sync on, a personal contact linked by CustomerID = ContactID passes
    ' its newer fields to the account contact.
    <Fact>
    Public Sub ChangedPersonalContactUpdatesItsAccountContact()
        CrmDatabaseChosen()
        Dim account = AccountContact("Dora Dup", "dora@old.example", "C-DORA")
        ContactSync("PDAContactSync", "1")
        Try
            Dim personal As Outlook.ContactItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts).Items.Add("IPM.Contact")
            personal.FullName = "Dora Dup"
            personal.CustomerID = "C-DORA"
            personal.Email1Address = "dora@old.example"
            personal.Save()
            personal.Email1Address = "dora@new.example"
            personal.Save()
            Assert.Equal("dora@new.example", CrmFolder("FACCACCOUNTCONTACTS000000000000000000000").Items.Find("[ContactID] = 'C-DORA'").Email1Address)
        Finally
            ContactSync("PDAContactSync", "0")
        End Try
    End Sub

    ' a saved task without the CRM fields (made elsewhere, e.g. on a phone) opened in its
    ' window gets them, with their values, from its Global Tasks entry (TaskID = its EntryID).
    <Fact>
    Public Sub OpenedTaskGetsItsCrmFieldsFromGlobalTasks()
        Dim task As Outlook.TaskItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Add("IPM.Task")
        task.Subject = "Synced from phone"
        task.Save()
        ' as it came in: none of the CRM task form's fields stored
        While task.UserProperties.Count > 0
            task.UserProperties.Remove(1)
        End While
        task.Save()
        Dim entry As Outlook.TaskItem = CrmFolder("FGLOBALTASKS0000000000000000000000000000").Items.Add("IPM.Task")
        For Each name In {"TaskID", "ContactID", "Account Name"}
            entry.UserProperties.Add(name, Outlook.OlUserPropertyType.olText)
        Next
        entry.UserProperties("TaskID").Value = task.EntryID
        entry.UserProperties("ContactID").Value = "C-SYNC"
        entry.UserProperties("Account Name").Value = "Acme"
        entry.Save()
        task.Display()
        Try
            Assert.Equal("C-SYNC", task.UserProperties("ContactID").Value)
            Assert.Equal("Acme", task.UserProperties("Account Name").Value)
            Assert.Equal(task.EntryID, task.UserProperties("TaskID").Value)
        Finally
            CType(task.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
        End Try
    End Sub

    ' a folder switch invalidates the control the contact-folder callback last stored, so
    ' Office asks again whether the contact-folder group shows (it does on a contact folder).
    <Fact>
    Public Sub FolderSwitchInvalidatesTheContactFolderControl()
        Dim mapping = F.AddIn.GetType().Assembly.GetType("MiveDex.Mapping").GetField("MyContactUI")
        Dim hostUI = mapping.GetValue(Nothing)
        Dim spy As New RibbonUISpy()
        mapping.SetValue(Nothing, spy)
        Try
            Dim explorer = F.Host.Application.ActiveExplorer()
            explorer.CurrentFolder = CrmFolder("FACCACCOUNTCONTACTS000000000000000000000")
            Assert.True(F.Host.Window.Controls.Find("EmailBlast", True).Single().Visible)
            Assert.Equal("EmailBlast", spy.Invalidated.Last())
            spy.Invalidated.Clear()
            explorer.CurrentFolder = CrmFolder("FACCNOTES0000000000000000000000000000000")
            Assert.NotEmpty(spy.Invalidated)
            Assert.False(F.Host.Window.Controls.Find("EmailBlast", True).Single().Visible)
        Finally
            mapping.SetValue(Nothing, hostUI)
        End Try
    End Sub

    Private Class RibbonUISpy
        Implements Microsoft.Office.Core.IRibbonUI
        Public ReadOnly Invalidated As New List(Of String)

        Public Sub Invalidate() Implements Microsoft.Office.Core.IRibbonUI.Invalidate
        End Sub

        Public Sub InvalidateControl(ControlID As String) Implements Microsoft.Office.Core.IRibbonUI.InvalidateControl
            Invalidated.Add(ControlID)
        End Sub
    End Class

    ' the five-minute pass resets the runaway counters and turns the user's open workflow
    ' task in Global Tasks into a task in Tasks for its contact, then marks it complete; the new
    ' task is copied to Global Tasks once.
    <Fact>
    Public Sub WorkflowPassCreatesTheTaskAWorkflowAsksFor()
        CrmDatabaseChosen()
        Options("UserName", "Sam Sales")
        AccountContact("Wendy Work", "wendy@acme.example", "C-WENDY")
        ' a step of a sales workflow as E-mail Blast files it (the CRM task form's fields)
        Dim workflow As Outlook.TaskItem = CrmFolder("FGLOBALTASKS0000000000000000000000000000").Items.Add("IPM.Task.JalviLinTask")
        For Each name In {"Account Manager", "ContactID", "Inquiry ID", "Inquiry Name"}
            workflow.UserProperties.Add(name, Outlook.OlUserPropertyType.olText)
        Next
        workflow.Subject = "Follow up"
        workflow.BillingInformation = "Task"
        workflow.UserProperties("Account Manager").Value = "Sam Sales"
        workflow.UserProperties("ContactID").Value = "C-WENDY"
        workflow.Save()
        RunAwayTasks = 31
        Dim splash = F.Field("SplashScreen")
        splash.GetType().GetMethod("CheckforEmailsToSendTimer_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(splash, {Nothing, EventArgs.Empty})
        Assert.InRange(RunAwayTasks, 0, 30)
        Assert.Single(Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Cast(Of Outlook.TaskItem)().
            Where(Function(t) t.Subject.StartsWith("Follow up Wendy Work - Acme")))
        Assert.Single(CrmFolder("FGLOBALTASKS0000000000000000000000000000").Items.Cast(Of Object)().
            Where(Function(t) CStr(t.Subject).StartsWith("Follow up Wendy Work - Acme")))
        ' the step is complete in the mailbox's file, so the next start of Outlook does not use it again
        Dim saved = Xml.Linq.XDocument.Load(Path.Combine(F.Dir, "store.xml")).Descendants("item").
            Single(Function(x) x.Elements("p").Any(Function(p) CStr(p.Attribute("n")) = "EntryID" AndAlso p.Value = workflow.EntryID))
        Assert.Equal("100", saved.Elements("p").Single(Function(p) CStr(p.Attribute("n")) = "PercentComplete").Value)
    End Sub

    ' Filing rules: mail already filed (a note with its EntryID in Email), private mail and mail
    ' from a contact marked "Do Not Autofile" get no note when read.
    <Fact>
    Public Sub ReadMailIsNotFiledWhenFiledBeforePrivateOrFromADoNotAutofileContact()
        CrmDatabaseChosen()
        Options("AutoFileEmails", "1")
        AccountContact("Fred Filed", "fred@acme.example", "C-FRED")
        Dim family = AccountContact("Kim Kin", "kim@home.example", "C-KIM")
        family.UserProperties.Add("Do Not Autofile", Outlook.OlUserPropertyType.olYesNo).Value = True
        family.Save()
        Dim filed = InboxMail("Invoice", "fred@acme.example", "Attached.")
        Dim earlier As Outlook.PostItem = CrmFolder("FACCEMAIL0000000000000000000000000000000").Items.Add("IPM.Post.Note")
        earlier.UserProperties("NoteID").Value = filed.EntryID
        earlier.Save()
        Dim personal = InboxMail("Dinner", "fred@acme.example", "Friday?")
        personal.Sensitivity = Outlook.OlSensitivity.olPersonal
        personal.Save()
        Dim kin = InboxMail("Hi", "kim@home.example", "Hello.")
        For Each mail In {filed, personal, kin}
            mail.UnRead = False
            mail.Save()
        Next
        Assert.Single(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", filed.EntryID))
        Assert.Empty(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", personal.EntryID))
        Assert.Empty(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", kin.EntryID))
    End Sub

    ' Contact sync rule: an account contact whose personal twin already exists (same first and
    ' last name) is linked to it, not copied again: the twin keeps the account contact's ContactID
    ' as its CustomerID, and linking alone leaves the account contact's fields as they are.
    <Fact>
    Public Sub NewAccountContactWithAPersonalTwinIsNotCopiedAgain()
        CrmDatabaseChosen()
        Dim contacts = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Dim twin As Outlook.ContactItem = contacts.Items.Add("IPM.Contact")
        twin.FirstName = "Nina"
        twin.LastName = "Name"
        twin.Save()
        ContactSync("PDAContactSync", "1", "SyncAllContacts", "1")
        Try
            Dim c As Outlook.ContactItem = CrmFolder("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
            c.FirstName = "Nina"
            c.LastName = "Name"
            c.UserProperties("ContactID").Value = "C-NINA"
            c.JobTitle = "Buyer"
            c.Save()
            Assert.Single(contacts.Items.Cast(Of Outlook.ContactItem)().Where(Function(x) x.FirstName = "Nina" AndAlso x.LastName = "Name"))
            Assert.Equal("C-NINA", CType(Session.GetItemFromID(twin.EntryID), Outlook.ContactItem).CustomerID)
            Assert.Equal("Buyer", CType(Session.GetItemFromID(c.EntryID), Outlook.ContactItem).JobTitle)
        Finally
            ContactSync("PDAContactSync", "0", "SyncAllContacts", "0")
        End Try
    End Sub
    ' with AllowBlankGC on and no team calendar of the configured name, a changed CRM
    ' appointment still gets its note, and the change returns (the retry runs once).
    <Fact>
    Public Sub ChangedAppointmentWithoutTheTeamCalendarIsNotedAndReturns()
        CrmDatabaseChosen()
        Options("GlobalCalendar", "No Such Calendar", "AllowBlankGC", "1")
        Try
            Dim appt As Outlook.AppointmentItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Add("IPM.Appointment.SalesOutlookAppt")
            appt.Subject = "Lunch"
            appt.UserProperties("ContactID").Value = "C-ANN"
            appt.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText).Value = appt.EntryID
            appt.Save()
            appt.Location = "Cafe"
            Dim changed = Threading.Tasks.Task.Run(Sub() appt.Save())
            Assert.True(changed.Wait(TimeSpan.FromSeconds(30)), "the appointment change never returned")
            Assert.Single(InFolder("FACCNOTES0000000000000000000000000000000", "NoteID", appt.EntryID))
        Finally
            For Each name In {"GlobalCalendar", "AllowBlankGC"}
                AddInFixture.Key(OptionsSO).DeleteValue(name, False)
                AddInFixture.Key(OptionsJL).DeleteValue(name, False)
            Next
        End Try
    End Sub

    ' a task opened from its Global Tasks entry takes the entry's team and inquiry (not its
    ' account manager as the team, nor empty inquiry fields).
    <Fact>
    Public Sub OpenedTaskGetsItsTeamAndInquiryFromGlobalTasks()
        Dim task As Outlook.TaskItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Add("IPM.Task")
        task.Subject = "Synced team task"
        task.Save()
        While task.UserProperties.Count > 0
            task.UserProperties.Remove(1)
        End While
        task.Save()
        Dim entry As Outlook.TaskItem = CrmFolder("FGLOBALTASKS0000000000000000000000000000").Items.Add("IPM.Task")
        For Each kv In {"TaskID=" & task.EntryID, "ContactID=C-TEAM", "Account Manager=Jo", "Team=East", "Inquiry ID=I-7", "Inquiry Name=Late delivery"}
            entry.UserProperties.Add(kv.Split("="c)(0), Outlook.OlUserPropertyType.olText).Value = kv.Split("="c)(1)
        Next
        entry.Save()
        task.Display()
        Try
            Assert.Equal("East", task.UserProperties("Team").Value)
            Assert.Equal("I-7", task.UserProperties("Inquiry ID").Value)
            Assert.Equal("Late delivery", task.UserProperties("Inquiry Name").Value)
        Finally
            CType(task.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
        End Try
    End Sub

    ' the note of a filed mail keeps the mail's sender as its Original Sender.
    <Fact>
    Public Sub FiledMailKeepsItsSenderAsOriginalSender()
        CrmDatabaseChosen()
        Options("AutoFileEmails", "1")
        AccountContact("Olga Orig", "olga@acme.example", "C-OLGA")
        Dim mail = InboxMail("Order 44", "olga@acme.example", "Thanks.")
        mail.UnRead = False
        mail.Save()
        Dim note = NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID).Single()
        Assert.Equal("olga@acme.example", note.UserProperties("Original Sender").Value)
    End Sub

End Class
