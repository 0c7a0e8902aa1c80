Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' Notes and e-mail: Create Note, e-mail blast, sales workflow, workflow and flag
' reminders, templates, view filters; each as the ribbon opens it, on the add-in in OfficeHost with
' a small mailbox made here.
<Collection("AddIn")>
Public Class NotesEmailTests
    Implements IDisposable
    Private ReadOnly F As AddInFixture
    Private ReadOnly Session As Outlook.NameSpace
    Private ReadOnly Made As New List(Of Object)

    Public Sub New(fixture As AddInFixture)
        F = fixture
        Session = F.Host.Application.Session
        ' the CRM folder under the older product name, as the settings window's folder pick writes it
        AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin").SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin").SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
        AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").SetValue("OneDrivePath", "")
    End Sub

    ' the records a test made leave the mailbox the other tests share
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each item In Made
            Try
                item.Delete()
            Catch ex As Exception
            End Try
        Next
    End Sub

    ' a Drop Downs record (a template or workflow step)
    Private Function DropDown(recordType As String, subject As String, body As String, Optional group As String = "", Optional other As String = "") As Outlook.PostItem
        Dim p As Outlook.PostItem = Folder("FACCDROPDOWNS000000000000000000000000000").Items.Add("IPM.Post.Drop Down")
        p.Subject = subject
        p.HTMLBody = body
        p.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText).Value = recordType
        p.UserProperties.Add("Product Group", Outlook.OlUserPropertyType.olKeywords).Value = group
        p.UserProperties.Add("Other", Outlook.OlUserPropertyType.olText).Value = other
        p.Save()
        Made.Add(p)
        Return p
    End Function

    ' runs act on a window of type T once it shows (from a timer of the modal loop it runs in)
    Private Shared Sub WhenShown(Of T As Form)(act As Action(Of T), Optional title As String = Nothing)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim w = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso (title Is Nothing OrElse x.Text = title))
                                   If w Is Nothing Then Return
                                   timer.Stop()
                                   act(w)
                               End Sub
        timer.Start()
    End Sub

    Private Sub SelectInExplorer(folderId As String, ParamArray items As Object())
        Dim explorer = F.Host.Application.ActiveExplorer
        explorer.CurrentFolder = Folder(folderId)
        Application.DoEvents()
        explorer.ClearSelection()
        For Each i In items
            explorer.AddToSelection(i)
        Next
    End Sub

    Private Function SentMail(subject As String) As Outlook.MailItem
        Return Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Find("[Subject] = '" & subject & "'")
    End Function

    Private Function Folder(id As String) As Outlook.MAPIFolder
        Return Session.GetFolderFromID(id)
    End Function

    ' an Account Contact of account Acme
    Private Function Contact(name As String, email As String) As Outlook.ContactItem
        Dim c As Outlook.ContactItem = Folder("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
        c.FullName = name
        c.FirstName = name.Split(" "c)(0)
        c.CompanyName = "Acme"
        c.Email1Address = email
        c.UserProperties("AccountID").Value = "A-1"
        c.UserProperties("ContactID").Value = "C-" & name
        c.UserProperties("Account Manager").Value = "Jo"
        c.Save()
        Made.Add(c)
        Return c
    End Function

    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ' Create Note for a sent mail selected in the explorer: the note lands in the Email
    ' folder with the contact's ids and the mail attached; the mail is flagged as filed.
    <Fact>
    Public Sub CreateNoteFilesTheMailForItsContact()
        Contact("Ann Lee", "ann@acme.example")
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.To = "ann@acme.example"
        mail.Subject = "Quote 7"
        mail.Body = "Price list attached."
        mail.Send()
        Dim sent = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        mail = sent.Items.Find("[Subject] = 'Quote 7'")
        F.Host.Application.ActiveExplorer.CurrentFolder = sent
        F.Host.Application.ActiveExplorer.ClearSelection()
        F.Host.Application.ActiveExplorer.AddToSelection(mail)

        F.Host.Click("CreateNoteItemEx")
        Dim dialog = Shown(Of MiveDex.dlgSend)()
        Dim grid = Find(Of DataGridView)(dialog, "lstItem")
        Dim addresses = grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) r.Cells(0).Value IsNot Nothing).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
        Assert.Contains("ann@acme.example", addresses)
        Assert.Equal("E-mail (Sent)", Find(Of ComboBox)(dialog, "cbEmailType").Text)
        grid.ClearSelection()
        grid.Rows(addresses.IndexOf("ann@acme.example")).Selected = True
        Find(Of Button)(dialog, "SelectButton").PerformClick()

        Dim note As Outlook.PostItem = Folder("FACCEMAIL0000000000000000000000000000000").Items.Find("[Subject] = 'Quote 7'")
        Assert.NotNull(note)
        Assert.Equal("IPM.Post.Note", note.MessageClass)
        Assert.Equal("C-Ann Lee", note.UserProperties("ContactID").Value)
        Assert.Equal("A-1", note.UserProperties("AccountID").Value)
        Assert.Equal("Ann Lee", note.UserProperties("Contact Name").Value)
        Assert.Equal(mail.EntryID, note.UserProperties("NoteID").Value)
        Assert.Equal("E-mail (Sent)", note.UserProperties("Type").Value)
        Assert.Equal(1, note.Attachments.Count)
        mail = Session.GetItemFromID(mail.EntryID)
        Assert.Equal("SO Auto Filed", mail.BillingInformation)
        Assert.Equal(Outlook.OlFlagStatus.olFlagComplete, mail.FlagStatus)
    End Sub

    ' Create Note's Type list holds the Note Types of Drop Downs, read from the cache Refresh
    ' Cache writes (a null key asks the INI section for all its names)
    <Fact>
    Public Sub CreateNoteListsTheNoteTypesOfTheCache()
        DropDown("Note Type", "Site Visit", "")
        F.Host.Click("Cache")
        F.Host.Click("CreateNoteItemEx")
        Dim dialog = Shown(Of MiveDex.dlgSend)()
        Dim types = Find(Of ComboBox)(dialog, "cbEmailType").Items.Cast(Of Object)().Select(Function(x) CStr(x)).ToList()
        dialog.Close()
        Assert.Contains("Site Visit", types)
    End Sub

    ' E-mail Blast from the ribbon to two selected contacts: the template's placeholders
    ' are filled per contact, each mail is sent and a history line heads the contact's notes.
    <Fact>
    Public Sub EmailBlastSendsTheTemplateToEachSelectedContact()
        DropDown("Email Blast", "Spring Offer", "<p>Hello %FIRSTNAME% of %ACCOUNTNAME%</p>")
        Dim bob = Contact("Bob Ray", "bob@acme.example")
        Dim cy = Contact("Cy Dunn", "cy@acme.example")
        bob.UserProperties("Account Name").Value = "Acme"
        bob.Save()
        SelectInExplorer("FACCACCOUNTCONTACTS000000000000000000000", bob, cy)
        WhenShown(Of MiveDex.EmailBlast)(Sub(w)
                                              Find(Of ComboBox)(w, "ComboBox1").SelectedItem = "Spring Offer"
                                              Find(Of Button)(w, "CreateEmailBlast").PerformClick()
                                          End Sub)
        Dim boxes = Answering(Sub() F.Host.Click("EmailBlast"), "Yes", "OK")
        Assert.Equal(2, boxes.Count)
        Dim sent = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Cast(Of Object)().OfType(Of Outlook.MailItem)().Where(Function(m) m.Subject = "Spring Offer").ToList()
        Assert.Equal({"bob@acme.example", "cy@acme.example"}, sent.Select(Function(m) m.To).OrderBy(Function(x) x).ToArray())
        Assert.Contains("Hello Bob of Acme", sent.Single(Function(m) m.To = "bob@acme.example").HTMLBody)
        Assert.Contains("Email Spring Offer Sent.", CType(Session.GetItemFromID(cy.EntryID), Outlook.ContactItem).Body)
    End Sub

    ' the steps of a campaign in Global Tasks for a contact
    Private Function Steps(contactId As String) As List(Of Outlook.TaskItem)
        Return Folder("FGLOBALTASKS0000000000000000000000000000").Items.Cast(Of Object)().OfType(Of Outlook.TaskItem)().
            Where(Function(t) CStr(t.UserProperties("ContactID").Value) = contactId).OrderBy(Function(t) t.DueDate).ToList()
    End Function

    ' for selected contacts (E-mail Blast, Sales Workflow tab): one Global Tasks step per
    ' campaign record, weekly apart, with its type and the read-receipt flag the readers look for.
    <Fact>
    Public Sub WorkflowForSelectedContactsSchedulesEachStep()
        DropDown("Email Blast", "Welcome mail", "<p>Hi</p>", "Welcome", "1")
        DropDown("Task", "Welcome call", "", "Welcome", "2")
        Dim dee = Contact("Dee Fox", "dee@acme.example")
        SelectInExplorer("FACCACCOUNTCONTACTS000000000000000000000", dee)
        WhenShown(Of MiveDex.EmailBlast)(Sub(w)
                                              Find(Of TabControl)(w, "TabControl1").SelectedIndex = 1
                                              Find(Of ComboBox)(w, "ComboBox2").SelectedItem = "Welcome"
                                              Find(Of DataGridView)(w, "TemplatesView").EndEdit() ' a click elsewhere
                                              Find(Of CheckBox)(w, "ReadReceipt").Checked = True
                                              Find(Of Button)(w, "Button3").PerformClick()
                                          End Sub)
        Answering(Sub() F.Host.Click("EmailBlast"), "OK")
        Dim tasks = Steps("C-Dee Fox")
        Assert.Equal({"Welcome mail", "Welcome call"}, tasks.Select(Function(t) t.Subject).ToArray())
        Assert.Equal({"Email Blast", "Task"}, tasks.Select(Function(t) t.BillingInformation).ToArray())
        Assert.Equal({Today.AddDays(7), Today.AddDays(14)}, tasks.Select(Function(t) t.DueDate.Date).ToArray())
        Assert.All(tasks, Sub(t) Assert.Equal("True", t.UserProperties("Inquiry ID").Value))
        Assert.All(tasks, Sub(t) Assert.Equal("Welcome", t.Mileage))
        Assert.Equal("IPM.Task.JalviLinTask", tasks(0).MessageClass)
    End Sub

    ' a holiday step (Christmas) is scheduled on its day, the next one still to come
    <Fact>
    Public Sub WorkflowSchedulesAHolidayStepOnTheHoliday()
        DropDown("Email Blast", "Christmas greetings", "<p>Hi</p>", "Season", "1")
        Dim fay = Contact("Fay Moss", "fay@acme.example")
        SelectInExplorer("FACCACCOUNTCONTACTS000000000000000000000", fay)
        WhenShown(Of MiveDex.EmailBlast)(Sub(w)
                                              Find(Of TabControl)(w, "TabControl1").SelectedIndex = 1
                                              Find(Of ComboBox)(w, "ComboBox2").SelectedItem = "Season"
                                              Find(Of DataGridView)(w, "TemplatesView").EndEdit() ' a click elsewhere
                                              Find(Of Button)(w, "Button3").PerformClick()
                                          End Sub)
        Answering(Sub() F.Host.Click("EmailBlast"), "OK")
        Dim christmas = New Date(Today.Year, 12, 20)
        Assert.Equal(If(christmas < Today, christmas.AddYears(1), christmas), Steps("C-Fay Moss").Single().DueDate.Date)
    End Sub

    ' for the open contact (Sales Workflow, shown on it): the steps, a history line on the
    ' contact and the message that it is scheduled. The campaigns are listed from the mailbox's
    ' file (as after Outlook starts again); a click elsewhere after the choice keeps the steps.
    <Fact>
    Public Sub WorkflowForTheOpenContactSchedulesAndNotesIt()
        DropDown("Email Blast", "Autumn mail", "<p>Hi</p>", "Autumn", "1")
        File.SetLastWriteTimeUtc(Path.Combine(F.Dir, "store.xml"), Date.UtcNow.AddMinutes(1))
        Dim eve = Contact("Eve Hart", "eve@acme.example")
        eve.Display()
        Try
            F.Host.RefreshVisibility()
            Assert.True(F.Host.Window.Controls.Find("EmailCampaignTemplates", True).Single().Visible)
            F.Host.Click("EmailCampaignTemplates")
            Dim campaign = Shown(Of MiveDex.EmailCampaign)()
            Find(Of ComboBox)(campaign, "ComboBox1").SelectedItem = "Autumn"
            Find(Of DataGridView)(campaign, "TemplatesView").EndEdit() ' a click elsewhere
            Dim boxes = Answering(Sub() Find(Of Button)(campaign, "Button1").PerformClick(), "OK")
            Assert.Equal({"Autumn mail"}, Steps("C-Eve Hart").Select(Function(t) t.Subject).ToArray())
            Assert.Contains("Email Campaign 'Autumn' was scheduled.", CType(Session.GetItemFromID(eve.EntryID), Outlook.ContactItem).Body)
            Assert.Single(boxes)
            ' without a Global Tasks folder beside the profile folder nothing is scheduled, and it says so
            F.Host.Click("EmailCampaignTemplates")
            campaign = Shown(Of MiveDex.EmailCampaign)()
            Find(Of ComboBox)(campaign, "ComboBox1").SelectedItem = "Autumn"
            Find(Of DataGridView)(campaign, "TemplatesView").EndEdit()
            Dim key = AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            Dim profiles = key.GetValue("AccountProfileFolderID")
            key.SetValue("AccountProfileFolderID", "FACCACCOUNTCONTACTS000000000000000000000")
            Try
                boxes = Answering(Sub() Find(Of Button)(campaign, "Button1").PerformClick(), "OK")
                Assert.StartsWith("Error:", boxes.Single())
            Finally
                AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin").SetValue("AccountProfileFolderID", profiles)
            End Try
        Finally
            CType(eve.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
        End Try
    End Sub

    ' runs a job that asks or tells in message boxes, pressing in each the first of the buttons
    ' named (a timer of their modal loops does it, once the box has its buttons); their texts
    Private Shared Function Answering(job As Action, ParamArray buttons As String()) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(b) b.GetType().Name = "MessageBoxForm").ToList()
                                   Dim press = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) buttons.Contains(b.Text.Replace("&", "")))
                                   If press Is Nothing Then Continue For
                                   seen.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(box)))
                                   press.PerformClick()
                               Next
                           End Sub
        t.Start()
        Try
            job()
        Finally
            t.Stop()
        End Try
        Return seen
    End Function

    ' runs a job with the Global Tasks copy of saved tasks (the add-in's Tasks events, another job)
    ' switched off
    Private Shared Sub WithoutGlobalTasks(job As Action)
        ' The keys are opened anew each time: under Mono, a key the add-in closes detaches every
        ' other open key of its path.
        Dim keys = Function() {"SalesOutlook", "JalviLin"}.Select(Function(n) AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\" & n)).ToList()
        keys().ForEach(Sub(k) k.SetValue("EnableGlobalTasks", "0"))
        Try
            job()
        Finally
            keys().ForEach(Sub(k) k.DeleteValue("EnableGlobalTasks", False))
        End Try
    End Sub

    ' the window of type T a ribbon button opened
    Private Shared Function Shown(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last(Function(x) x.Visible)
    End Function

    ' a workflow step of the user's in Global Tasks, due yesterday
    Private Function DueStep(subject As String, type As String, contactId As String) As Outlook.TaskItem
        Dim t As Outlook.TaskItem = Folder("FGLOBALTASKS0000000000000000000000000000").Items.Add("IPM.Task.JalviLinTask")
        t.Subject = subject
        t.BillingInformation = type
        t.DueDate = Today.AddDays(-1)
        t.UserProperties("ContactID").Value = contactId
        t.UserProperties("Account Manager").Value = "Jo"
        t.Save()
        Made.Add(t)
        Return t
    End Function

    ' due workflow steps: a Task step becomes the user's task (step done), an
    ' e-mail step waits in the workflow window, whose Send Selected mails the template to the
    ' contact and completes the step.
    <Fact>
    Public Sub DueWorkflowStepsMakeTasksAndSendFromTheWindow()
        AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").SetValue("UserName", "Jo")
        WithoutGlobalTasks(Sub()
            DropDown("Email Blast", "Gus mail", "<p>Dear %FIRSTNAME%</p>")
            Contact("Gus Lin", "gus@acme.example")
            Dim mailStep = DueStep("Gus mail", "Email Blast", "C-Gus Lin")
            Dim callStep = DueStep("Call Gus", "Task", "C-Gus Lin")
            Dim boxes = Answering(Sub() F.Host.Click("CRMReminder"), "OK")
            Assert.Equal("", String.Join("|", boxes))

            Dim tasks = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Cast(Of Object)().OfType(Of Outlook.TaskItem)()
            Assert.Contains(tasks, Function(t) t.Subject.StartsWith("Call Gus Gus Lin - Acme") AndAlso CStr(t.UserProperties("ContactID").Value) = "C-Gus Lin")
            Assert.True(CType(Session.GetItemFromID(callStep.EntryID), Outlook.TaskItem).Complete)
            Dim window = Shown(Of MiveDex.WorkFlowReminder)()
            Dim grid = Find(Of DataGridView)(window, "ContactReminders")
            Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(2).Value) = "Gus mail")
            grid.ClearSelection()
            row.Selected = True
            Find(Of Button)(window, "Run").PerformClick()
            Assert.Contains("Dear Gus", SentMail("Gus mail").HTMLBody)
            Assert.True(CType(Session.GetItemFromID(mailStep.EntryID), Outlook.TaskItem).Complete)
            window.Close()
        End Sub)
    End Sub

    ' Reminders lists the flagged contacts that are due; Snooze moves a reminder on,
    ' Dismiss puts it out of reach.
    <Fact>
    Public Sub FlagRemindersSnoozeAndDismiss()
        Dim due = Today.AddDays(-1).AddHours(9)
        Dim flagged = {Contact("Hal Ives", "hal@acme.example"), Contact("Ida Ng", "ida@acme.example")}
        Dim window = ShowReminders(due, flagged)
        Dim grid = Find(Of DataGridView)(window, "ContactReminders")
        Dim pick = Sub(name As String)
                       grid.ClearSelection()
                       grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = name).Selected = True
                   End Sub
        Assert.Equal("Call back", CStr(grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "Hal Ives").Cells(4).Value))
        pick("Hal Ives")
        Find(Of ComboBox)(window, "SnoozeTime").Text = "1 week"
        Find(Of Button)(window, "SnoozeButton").PerformClick()
        pick("Ida Ng")
        Find(Of Button)(window, "DismIssButton").PerformClick()
        Assert.Equal(due.AddDays(7), CType(Session.GetItemFromID(flagged(0).EntryID), Outlook.ContactItem).ReminderTime)
        Assert.Equal(#1/1/4501#, CType(Session.GetItemFromID(flagged(1).EntryID), Outlook.ContactItem).ReminderTime)
        window.Close()
    End Sub

    ' Snooze over selected rows, one of whose contacts is gone (deleted for good): each
    ' remaining reminder moves on once.
    <Fact>
    Public Sub SnoozeMovesEachReminderOnceWhenARowsContactIsGone()
        Dim due = Today.AddDays(-1).AddHours(9)
        Dim flagged = {Contact("Jan Oak", "jan@acme.example"), Contact("Kim Poe", "kim@acme.example")}
        Dim window = ShowReminders(due, flagged)
        Dim grid = Find(Of DataGridView)(window, "ContactReminders")
        grid.ClearSelection()
        For Each r In grid.Rows.Cast(Of DataGridViewRow)().Where(Function(x) {"Jan Oak", "Kim Poe"}.Contains(CStr(x.Cells(0).Value)))
            r.Selected = True
        Next
        ' the contact of the row Snooze reaches second: to Deleted Items, then out of it
        Dim gone = flagged.Single(Function(c) c.FullName = CStr(grid.SelectedRows(1).Cells(0).Value))
        gone.Delete()
        gone.Delete()
        Find(Of ComboBox)(window, "SnoozeTime").Text = "1 week"
        Find(Of Button)(window, "SnoozeButton").PerformClick()
        Dim kept = flagged.Single(Function(c) c IsNot gone)
        Assert.Equal(due.AddDays(7), CType(Session.GetItemFromID(kept.EntryID), Outlook.ContactItem).ReminderTime)
        window.Close()
    End Sub

    ' the contacts flagged "Call back" with a reminder at due, and the Reminders window shown
    Private Function ShowReminders(due As Date, flagged As Outlook.ContactItem()) As MiveDex.ContactReminder
        For Each c In flagged
            c.PropertyAccessor.SetProperty("urn:schemas:httpmail:messageflag", "Call back")
            c.ReminderSet = True
            c.ReminderTime = due
            c.Save()
        Next
        F.Host.Click("CRMReminder")
        Return Shown(Of MiveDex.ContactReminder)()
    End Function

    ' Templates on an open contact: the template becomes a mail to the contact with its
    ' placeholders filled, shown for sending; a history line heads the contact's notes.
    <Fact>
    Public Sub TemplateForTheOpenContactMakesTheMail()
        DropDown("Email Blast", "Price update", "<p>Hi %FIRSTNAME%</p>")
        Dim max = Contact("Max Roe", "max@acme.example")
        max.Display()
        Try
            F.Host.Click("EmailContactTemplates")
            Dim templates = Shown(Of MiveDex.EmailTemplates)()
            Find(Of ComboBox)(templates, "ComboBox1").SelectedItem = "Price update"
            Find(Of Button)(templates, "Button1").PerformClick()
            Dim mail As Outlook.MailItem = F.Host.Application.Inspectors(F.Host.Application.Inspectors.Count).CurrentItem
            Assert.Equal("Price update", mail.Subject)
            Assert.Equal("max@acme.example", mail.To)
            Assert.Contains("Hi Max", mail.HTMLBody)
            CType(mail.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
            Assert.Contains("Email Template 'Price update' was sent.", CType(Session.GetItemFromID(max.EntryID), Outlook.ContactItem).Body)
        Finally
            CType(max.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
        End Try
    End Sub
    ' sending as another: Send As picks a user from the address book, Choose Email a
    ' second mailbox (Select Store); the blast goes out from that mailbox on the user's behalf.
    <Fact>
    Public Sub EmailBlastSendsOnBehalfFromAnotherMailbox()
        DropDown("Email Blast", "Board memo", "<p>Hi %FIRSTNAME%</p>")
        Dim una = Contact("Una Vo", "una@acme.example")
        Contact("Zed Boss", "zed@acme.example")
        Session.AddStore(Path.Combine(F.Dir, "Shared.xml"))
        Dim other = Session.Stores("Shared")
        SelectInExplorer("FACCACCOUNTCONTACTS000000000000000000000", una)
        Try
            WhenShown(Of MiveDex.EmailBlast)(Sub(w)
                                                  WhenShown(Of Form)(Sub(book)
                                                                         Dim list = book.Controls.OfType(Of ListBox)().Single()
                                                                         list.SelectedIndex = list.Items.IndexOf("Zed Boss <zed@acme.example>")
                                                                         book.AcceptButton.PerformClick()
                                                                     End Sub, "Choose JalviLin User")
                                                  Find(Of Button)(w, "Button4").PerformClick()
                                                  WhenShown(Of MiveDex.SelectStore)(Sub(s)
                                                                                        s.Controls.OfType(Of ListBox)().Single().SelectedItem = "Shared"
                                                                                        s.Controls.OfType(Of Button)().Single().PerformClick()
                                                                                    End Sub)
                                                  ' the designer hides Choose Email: its click as the code handles it
                                                  Dim choose = Find(Of Button)(w, "Button5")
                                                  choose.GetType().GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(choose, {EventArgs.Empty})
                                                  Find(Of ComboBox)(w, "ComboBox1").SelectedItem = "Board memo"
                                                  Find(Of Button)(w, "CreateEmailBlast").PerformClick()
                                              End Sub)
            Answering(Sub() F.Host.Click("EmailBlast"), "Yes", "OK")
            Dim mail As Outlook.MailItem = other.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Find("[Subject] = 'Board memo'")
            Assert.Equal("una@acme.example", mail.To)
            Assert.Equal("zed@acme.example", mail.SentOnBehalfOfName)
            Assert.Contains("Hi Una", mail.HTMLBody)
        Finally
            Session.RemoveStore(other.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox))
        End Try
    End Sub
    ' Create Note reads each Find definition of the system-folder cache; its restriction clause
    ' is kept whole.
    <Fact>
    Public Sub CreateNoteKeepsTheWholeRestrictionClause()
        Dim ini = Path.Combine(F.Dir, "appdata/SalesOutlook/sosystemfolder.ini")
        Dim before = If(File.Exists(ini), File.ReadAllText(ini), Nothing)
        File.WriteAllText(ini, "[People]" & vbCrLf & "Display in=Toolbar, Find" & vbCrLf & "FindDefinition=People Find" & vbCrLf &
                               "[People Find]" & vbCrLf & "RestrictionClause=[CompanyName] >= '<<mString>>'" & vbCrLf)
        Try
            F.Host.Click("CreateNoteItemEx")
            Dim dialog = Shown(Of MiveDex.dlgSend)()
            dialog.Close()
            Assert.Equal("[CompanyName] >= '<<mString>>'", CStr(dialog.MyRestrictClause(0)))
        Finally
            If before Is Nothing Then File.Delete(ini) Else File.WriteAllText(ini, before)
        End Try
    End Sub

    ' an e-mail step whose mail cannot go out (its contact has no address) stays pending in the
    ' workflow window, and the contact is not noted as having been sent the campaign.
    <Fact>
    Public Sub WorkflowMailThatCannotGoOutStaysPending()
        AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").SetValue("UserName", "Jo")
        DropDown("Email Blast", "Kay mail", "<p>Dear %FIRSTNAME%</p>")
        Dim kay = Contact("Kay Orr", "")
        Dim mailStep = DueStep("Kay mail", "Email Blast", "C-Kay Orr")
        Answering(Sub() F.Host.Click("CRMReminder"), "OK")
        Dim window = Shown(Of MiveDex.WorkFlowReminder)()
        Dim grid = Find(Of DataGridView)(window, "ContactReminders")
        grid.ClearSelection()
        grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(2).Value) = "Kay mail").Selected = True
        Find(Of Button)(window, "Run").PerformClick()
        Assert.False(CType(Session.GetItemFromID(mailStep.EntryID), Outlook.TaskItem).Complete)
        Assert.DoesNotContain("was sent", CType(Session.GetItemFromID(kay.EntryID), Outlook.ContactItem).Body)
        window.Close()
    End Sub

    ' a due Task step becomes the user's task (step done) also when no e-mail step is due.
    <Fact>
    Public Sub DueTaskStepWithNoMailStepMakesTheTask()
        AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").SetValue("UserName", "Jo")
        Contact("Lou Park", "lou@acme.example")
        Dim callStep = DueStep("Call Lou", "Task", "C-Lou Park")
        Answering(Sub() F.Host.Click("CRMReminder"), "OK")
        Dim tasks = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Cast(Of Object)().OfType(Of Outlook.TaskItem)()
        Assert.Contains(tasks, Function(t) t.Subject.StartsWith("Call Lou Lou Park - Acme"))
        Assert.True(CType(Session.GetItemFromID(callStep.EntryID), Outlook.TaskItem).Complete)
    End Sub

End Class
