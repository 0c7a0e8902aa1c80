Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The settings window (SalesOutlookFolderSettings, with the code it had under its older name) as
' the ribbon's AccountProfilesSelect opens it, on the starter mailbox.
<Collection("AddIn")>
Public Class SettingsWindowTests
    Private ReadOnly F As AddInFixture
    Private Const OptionsSO = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook"
    Private Const OptionsJL = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin"

    Public Sub New(fixture As AddInFixture)
        F = fixture
    End Sub

    Private Shared Function Ctl(Of T As Control)(window As Form, name As String) As T
        Return CType(window.Controls.Find(name, True).Single(), T)
    End Function

    ' A value set under both spellings of its key's path (in Mono's registry a key opened through
    ' My.Computer.Registry's spelling keeps its own copy of the values within a process).
    Private Shared Sub SetBoth(key As String, name As String, value As String)
        AddInFixture.Key(key).SetValue(name, value)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\" & key, name, value)
    End Sub

    Private Shared Function Value(key As String, name As String) As String
        Return Convert.ToString(AddInFixture.Key(key).GetValue(name, ""))
    End Function

    ' Runs a job that opens Outlook's folder picker and picks the folder named.
    Private Shared Sub Picking(job As Action, folder As String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               Dim picker = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(p) p.Text = "Select Folder")
                               If picker Is Nothing Then Exit Sub
                               Dim tree = picker.Controls.OfType(Of TreeView)().Single()
                               Dim find As Func(Of TreeNodeCollection, TreeNode) = Nothing
                               find = Function(nodes) nodes.Cast(Of TreeNode)().Select(Function(n) If(n.Text = folder, n, find(n.Nodes))).FirstOrDefault(Function(n) n IsNot Nothing)
                               tree.SelectedNode = find(tree.Nodes)
                               picker.Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
                           End Sub
        t.Start()
        Try
            job()
        Finally
            t.Stop()
        End Try
    End Sub

    ' the window shows the stored options; its panels switch; each option is written as it
    ' changes, under the key its readers use.
    <Fact>
    Public Sub OptionsAreShownAndWrittenAsTheyChange()
        AddInFixture.Key(OptionsJL).SetValue("UserName", "Ann Lee")
        AddInFixture.Key("SOFTWARE\\SalesOutlook").SetValue("BigButtonName1", "Deals")
        AddInFixture.Key(OptionsJL).SetValue("AutoFileEmails", "0")
        AddInFixture.Key("SOFTWARE\\JalviLin").SetValue("CheckForUpdates", "1")
        Dim window = MappingTests.Settings()
        Try
            Assert.Equal("Ann Lee", Ctl(Of TextBox)(window, "UserName").Text)
            Assert.Equal("Deals", Ctl(Of TextBox)(window, "BigButtonName1").Text)
            MappingTests.Click(window, "UserInfo")
            Assert.True(Ctl(Of Panel)(window, "UserInfoPanel").Visible)
            MappingTests.Click(window, "BigButton")
            Assert.True(Ctl(Of Panel)(window, "BigButtonPanel").Visible)
            Assert.False(Ctl(Of Panel)(window, "UserInfoPanel").Visible)
            MappingTests.Click(window, "Settings")
            Assert.False(Ctl(Of Panel)(window, "BigButtonPanel").Visible)
            Ctl(Of CheckBox)(window, "SaveIncomingEmail").Checked = True
            Ctl(Of CheckBox)(window, "DesktopSearch").Checked = True
            Ctl(Of CheckBox)(window, "CheckBox2").Checked = True
            Ctl(Of CheckBox)(window, "PopOut").Checked = True
            Ctl(Of TextBox)(window, "TextBox1").Text = "Ann"
            Ctl(Of TextBox)(window, "Alignment").Text = "East"
            Ctl(Of TextBox)(window, "BigButtonFolder1").Text = "Account Profiles"
            Ctl(Of CheckBox)(window, "CheckBox4").Checked = True
            Ctl(Of CheckBox)(window, "CheckBox6").Checked = False
            Ctl(Of TextBox)(window, "UserName").Text = "Ann Smith"
            Assert.Equal("1", Value(OptionsJL, "AutoFileEmails"))
            Assert.Equal("1", Value(OptionsSO, "AutoFileEmails"))
            Assert.Equal("1", Value(OptionsSO, "EnableDesktopSearch"))
            Assert.Equal("1", Value(OptionsJL, "SyncAllContacts"))
            Assert.Equal("1", Value("SOFTWARE\\SalesOutlook", "BigButtonPopOut"))
            Assert.Equal("Ann", Value(OptionsSO, "UserFirstName"))
            Assert.Equal("East", Value(OptionsJL, "Alignment"))
            Assert.Equal("Account Profiles", Value("SOFTWARE\\SalesOutlook", "BigButtonFolder1"))
            Assert.Equal("1", Value(OptionsJL, "AutoFileAtStartup"))
            Assert.Equal("0", Value("SOFTWARE\\SalesOutlook", "CheckForUpdates"))
            Assert.Equal("Ann Smith", Value(OptionsSO, "UserName"))
            Ctl(Of CheckBox)(window, "CheckBox4").Checked = False
            MappingTests.Click(window, "Button5")
            Assert.False(window.Visible)
        Finally
            window.Close()
        End Try
    End Sub

    ' the password typed in User Info is kept encrypted, not as typed, and shown again when the
    ' window opens.
    <Fact>
    Public Sub PasswordIsKeptEncryptedAndShownAgain()
        Dim window = MappingTests.Settings()
        Ctl(Of TextBox)(window, "CCPassword").Text = "Tr0ub4dor"
        window.Close()
        Assert.DoesNotContain("Tr0ub4dor", Value("SOFTWARE\\SalesOutlook", "PWD"))
        window = MappingTests.Settings()
        Try
            Assert.Equal("Tr0ub4dor", Ctl(Of TextBox)(window, "CCPassword").Text)
        Finally
            window.Close()
        End Try
    End Sub

    ' Select finds the Account Profiles folder in the mailbox, keeps its IDs (under both
    ' product names) and the user's name, and maps it.
    <Fact>
    Public Sub SelectFindsTheCrmFolderStoresItAndMaps()
        MappingTests.Mailbox(F)
        AddInFixture.Key(OptionsJL).SetValue("AccountProfileFolderID", "")
        File.Delete(Path.Combine(F.Dir, "appdata/JalviLin/JalviLinReports.mdb"))
        Dim window = MappingTests.Settings()
        Try
            Dim boxes = MappingTests.Answering(Sub() MappingTests.Click(window, "SelectFolder"), "Yes", "OK")
            Assert.Equal({"Choose JalviLin Database", "JalviLin"}, boxes)
            Assert.Equal("FACCOUNTPROFILES000000000000000000000000", Value(OptionsJL, "AccountProfileFolderID"))
            Assert.Equal("CRMSTORE0000000000000000000000000001", Value(OptionsJL, "JalviLinStoreID"))
            Assert.Equal("CRMSTORE0000000000000000000000000001", Value(OptionsSO, "SalesOutlookStoreID"))
            Assert.Equal(F.Host.Application.Session.CurrentUser.Name, Value(OptionsJL, "UserName"))
            Assert.EndsWith("SalesOutlook\Account Profiles", Ctl(Of TextBox)(window, "AccountProfiles").Text)
            Assert.True(File.Exists(Path.Combine(F.Dir, "appdata/JalviLin/JalviLinReports.mdb")))
        Finally
            window.Close()
        End Try
    End Sub

    ' Copy Contacts: the account contacts go to the personal Contacts folder once each, linked by
    ' CustomerID; contact sync is switched on.
    <Fact>
    Public Sub CopyContactsCopiesAccountContactsToPersonalContacts()
        SetBoth("SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", "")
        AddInFixture.Key(OptionsJL).SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        AddInFixture.Key(OptionsJL).SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
        Dim contact As Outlook.ContactItem = F.Host.Application.Session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
        contact.FirstName = "Copy"
        contact.LastName = "Me"
        contact.UserProperties("ContactID").Value = "C-COPY"
        contact.Save()
        SetBoth(OptionsJL, "PDAContactSync", "1") ' on from before
        Dim window = MappingTests.Settings()
        Try
            Ctl(Of CheckBox)(window, "CheckBox2").Checked = True
            Dim boxes = MappingTests.Answering(Sub() MappingTests.Click(window, "CopyContacts"), "Yes", "OK")
            Assert.Equal({"Copy Contacts", "JalviLin"}, boxes)
            Dim personal = F.Host.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
            Dim copy = personal.Items.Cast(Of Outlook.ContactItem)().Single(Function(c) c.CustomerID = "C-COPY")
            Assert.Equal("Copy", copy.FirstName)
            Assert.Equal("1", Value(OptionsJL, "PDAContactSync"))
        Finally
            window.Close()
        End Try
    End Sub

    ' Publish Forms: the installed Forms.pst is copied to the user's folder, opened as a store for
    ' its Task and Calendar form folders, and closed again.
    <Fact>
    Public Sub PublishFormsOpensAndClosesTheFormsStore()
        Dim install = Path.Combine(F.Dir, "pf/SalesOutlook")
        Directory.CreateDirectory(install)
        File.WriteAllText(Path.Combine(install, "Forms.pst"),
            "<store id=""FORMSSTORE000000000000000000000000001"" name=""Personal Forms"" root=""FORMSROOT0000000000000000000000000001"">" &
            "<folder id=""FFORMSTASK0000000000000000000000000000"" name=""Task Folder"" class=""IPF.Task"" />" &
            "<folder id=""FFORMSCALENDAR0000000000000000000000000"" name=""Calendar Folder"" class=""IPF.Appointment"" /></store>")
        Environment.SetEnvironmentVariable("ProgramFiles(x86)", Path.Combine(F.Dir, "pf"))
        Dim stores = F.Host.Application.Session.Stores.Count
        Dim window = MappingTests.Settings()
        Try
            Dim boxes = MappingTests.Answering(Sub() MappingTests.Click(window, "Publish"), "OK")
            Assert.Single(boxes)
            Assert.True(File.Exists(Path.Combine(F.Dir, "appdata/SalesOutlook/Forms.pst")))
            Assert.Equal(stores, F.Host.Application.Session.Stores.Count)
        Finally
            window.Close()
        End Try
    End Sub

    ' Publish Forms gives the task and mail forms' folders their NetSuite ID fields, not the
    ' calendar.
    <Fact>
    Public Sub PublishFormsPutsTheNetSuiteIDsOnTheirOwnForms()
        PublishFormsOpensAndClosesTheFormsStore()
        Dim session = F.Host.Application.Session
        Assert.Null(session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).UserDefinedProperties.Find("NSTaskID"))
        Assert.NotNull(session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts).UserDefinedProperties.Find("NSNoteID"))
    End Sub

    ' Default personal contacts, alternate inbox and System Folder are picked from the mailbox's
    ' folders and kept where their readers look.
    <Fact>
    Public Sub FoldersArePickedAndKept()
        Dim window = MappingTests.Settings()
        Try
            Picking(Sub() MappingTests.Click(window, "DefaultContacts"), "Leads")
            Assert.Equal("FLEADS0000000000000000000000000000000000", Value("SOFTWARE\\SalesOutlook", "DefaultContactsEntryID"))
            Assert.EndsWith("Leads", Ctl(Of TextBox)(window, "DefaultContactsName").Text)
            Picking(Sub() MappingTests.Click(window, "DefaultInbox"), "Email")
            Assert.Equal("FACCEMAIL0000000000000000000000000000000", Value("SOFTWARE\\JalviLin", "DefaultInboxEntryID"))
            Picking(Sub() MappingTests.Click(window, "Button2"), "System Folder")
            Assert.Equal("FSYSTEMFOLDER000000000000000000000000000", Value(OptionsSO, "SystemFolderID"))
            Assert.EndsWith("System Folder", Ctl(Of TextBox)(window, "SystemFolder").Text)
        Finally
            SetBoth("SOFTWARE\\SalesOutlook", "DefaultContactsEntryID", "")
            SetBoth("SOFTWARE\\SalesOutlook", "DefaultContactsStoreID", "")
            window.Close()
        End Try
    End Sub

    ' Attachment Path "Select": the folder chosen in the folder dialog is the attachment path.
    <Fact>
    Public Sub AttachmentPathIsChosenInTheFolderDialog()
        Dim window = MappingTests.Settings()
        Try
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(d) d.Modal)
                                   If dialog Is Nothing Then Exit Sub
                                   Dim all As Func(Of Control, IEnumerable(Of Control)) = Nothing
                                   all = Function(c) c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(all(x)))
                                   Dim tree = all(dialog).OfType(Of TreeView)().First()
                                   tree.SelectedNode = tree.Nodes(0)
                                   all(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                               End Sub
            t.Start()
            MappingTests.Click(window, "Button6")
            t.Stop()
            Dim chosen = Ctl(Of TextBox)(window, "OneDrivePath").Text
            Assert.NotEqual("", chosen)
            Assert.Equal(chosen, Value(OptionsSO, "OneDrivePath"))
        Finally
            window.Close()
        End Try
    End Sub

    ' Process Notes to One Drive: a note's attached mail is saved as .eml in the account's folder
    ' under the attachment path typed in the window; the note keeps that path and drops the attachment.
    <Fact>
    Public Sub ProcessNotesMovesAttachedMailToTheAttachmentPath()
        Dim drive = Path.Combine(F.Dir, "onedrive")
        AddInFixture.Key(OptionsSO).SetValue("OneDrivePath", "")
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = "Quote request"
        Dim note As Outlook.PostItem = F.Host.Application.Session.GetFolderFromID("FACCNOTES0000000000000000000000000000000").Items.Add("IPM.Post.Note")
        note.Subject = "Quote request"
        note.UserProperties("Account Name").Value = "Acme, Inc"
        note.Attachments.Add(mail, , 1)
        note.Save()
        Dim window = MappingTests.Settings()
        Try
            Ctl(Of TextBox)(window, "OneDrivePath").Text = drive
            MappingTests.Click(window, "UserInfo")
            Dim boxes = MappingTests.Answering(Sub() MappingTests.Click(window, "ProcessNotes"), "Yes", "No", "OK")
            Assert.Equal(3, boxes.Count)
            Assert.Single(Directory.GetFiles(Path.Combine(drive, "Acme Inc"), "*.eml"))
            Assert.StartsWith("\Acme Inc\", CStr(note.UserProperties("OneDriveAttachment").Value))
            Assert.Equal(0, note.Attachments.Count)
        Finally
            window.Close()
        End Try
    End Sub

    ' A note with two attached mails gets both saved as .eml and both attachments dropped.
    <Fact>
    Public Sub ProcessNotesMovesEachAttachedMail()
        Dim drive = Path.Combine(F.Dir, "onedrive2")
        Dim note As Outlook.PostItem = F.Host.Application.Session.GetFolderFromID("FACCNOTES0000000000000000000000000000000").Items.Add("IPM.Post.Note")
        note.Subject = "Two orders"
        note.UserProperties("Account Name").Value = "Duo"
        For Each subject In {"First order", "Second order"}
            Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
            mail.Subject = subject
            note.Attachments.Add(mail, , 1)
        Next
        note.Save()
        Dim window = MappingTests.Settings()
        Try
            Ctl(Of TextBox)(window, "OneDrivePath").Text = drive
            MappingTests.Click(window, "UserInfo")
            MappingTests.Answering(Sub() MappingTests.Click(window, "ProcessNotes"), "Yes", "No", "OK")
            Assert.Equal(2, Directory.GetFiles(Path.Combine(drive, "Duo"), "*.eml").Length)
            Assert.Equal(0, note.Attachments.Count)
        Finally
            window.Close()
        End Try
    End Sub

    ' Key opens the vendor's key generator (it makes no key for any check of this project).
    <Fact>
    Public Sub KeyOpensTheKeyGenerator()
        Dim window = MappingTests.Settings()
        ' the hidden "Key" button
        window.GetType().GetMethod("Button4_Click_1", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(window, {Nothing, EventArgs.Empty})
        Application.OpenForms.OfType(Of MiveDex.GenKey)().Single().Close()
    End Sub

    ' The dates utility stamps the date on every item of the folder picked, keeping the item's
    ' original date as CreatedDate.
    <Fact>
    Public Sub SetDatesStampsTheItemsOfThePickedFolder()
        Dim product As Outlook.PostItem = F.Host.Application.Session.GetFolderFromID("FACCPRODUCTS0000000000000000000000000000").Items.Add("IPM.Post")
        product.Subject = "Widget"
        product.Save()
        Dim window = MappingTests.Settings()
        MappingTests.Click(window, "BigButton")
        MappingTests.Click(window, "SetDates")
        Dim dates = Application.OpenForms.OfType(Of MiveDex.UpdateDates)().Single()
        Try
            Ctl(Of DateTimePicker)(dates, "DateTimePicker1").Value = #1/2/2030#
            Ctl(Of CheckBox)(dates, "CheckBox1").Checked = True
            Picking(Sub() MappingTests.Click(dates, "UpdateButton"), "Products")
            Dim stamped As Outlook.PostItem = F.Host.Application.Session.GetItemFromID(product.EntryID)
            Assert.NotNull(stamped.UserProperties.Find("CreatedDate"))
            Assert.Equal(#1/2/2030#, CDate(stamped.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x0E060040")).Date)
        Finally
            dates.Close()
        End Try
    End Sub
End Class
