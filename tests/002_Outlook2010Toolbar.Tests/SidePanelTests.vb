Imports Xunit
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

' Outlook (the add-in host) with the side panel add-in loaded once per test process (VSTO's
' Globals take one add-in), over a small CRM mailbox: the account Acme Corp (A1) with its contact
' Ann Smith (C1), an opportunity, a note and a service inquiry; the lead Bob Lee; Inbox mail from
' Ann, from Bob and from an unknown sender.
Public Class SidePanelFixture
    Implements IDisposable

    Friend Const LogonKey As String = "SOFTWARE\\Microsoft\\Office\\16.0\\Outlook\\AddIns\\JalviLin SidePanel"
    Friend ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "toolbar-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Host As OfficeHost.Host
    Friend ReadOnly Session As Object
    Friend ReadOnly StartPane As Control
    Friend ReadOnly StartPaneShown As Boolean
    Friend ReadOnly Profiles, Inbox, FromAnn, FromBob, FromNobody, Account, Ann, Bob, Opportunity, Note As Object

    Public Sub New()
        IO.Directory.CreateDirectory(IO.Path.Combine(Dir, "SalesOutlook"))
        IO.File.Copy("crm-store.xml", IO.Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", IO.Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        SetOption("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        SetOption("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        SetOption("EnableDesktopSearch", "0")
        SetOption("OneDrivePath", "")
        Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin").SetValue("SidePanelWidth", "")
        Registry.CurrentUser.CreateSubKey(LogonKey).DeleteValue("1", False)
        Host = New OfficeHost.Host()
        Host.Load("Outlook2010Toolbar.dll")
        Host.Start()
        Host.Window.Show()
        StartPane = FirstPane()
        StartPaneShown = StartPane.Visible
        Session = Host.Application.Session
        Profiles = Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000")
        Inbox = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)

        Account = Add(Profiles, "IPM.Post.Account", {"Subject", "Acme Corp"}, {"Account Name", "Acme Corp", "AccountID", "A1", "AccountPhone", "555-0100",
                      "AccountAddress1", "1 Main St", "AccountCity", "Austin", "AccountState", "TX", "Accountzip", "78701", "Team", "East", "Alignment", "Key"})
        Ann = Add(Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact",
                  {"FullName", "Ann Smith", "FirstName", "Ann", "LastName", "Smith", "Email1Address", "ann@acme.com", "CompanyName", "Acme Corp", "BusinessTelephoneNumber", "555-0101",
                   "MobileTelephoneNumber", "555-0102", "BusinessAddressStreet", "2 Side St", "BusinessAddressCity", "Austin", "BusinessAddressState", "TX", "BusinessAddressPostalCode", "78702"},
                  {"AccountID", "A1", "ContactID", "C1", "Team", "East", "Alignment", "Key"})
        Add(Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact", {"FullName", "Dana Smithers", "FirstName", "Dana", "LastName", "Smithers", "Email1Address", "dana@acme.com", "CompanyName", "Acme Corp"},
            {"AccountID", "A1", "ContactID", "C2"})
        Bob = Add(Profiles.Parent.Folders("Leads"), "IPM.Contact.Lead", {"FullName", "Bob Lee", "Email1Address", "bob@leadco.com", "CompanyName", "LeadCo"}, {"ContactID", "L1"})
        Opportunity = Add(Profiles.Folders("Opportunities"), "IPM.Post.Opportunity", {"Subject", "Big Deal"},
                          {"Opportunity Name", "Big Deal", "OppID", "O1", "AccountID", "A1", "ContactID", "C1", "Account Name", "Acme Corp", "Contact Name", "Ann Smith",
                           "PhoneAddressInfo", "555-0199", "CityAddressInfo", "Dallas", "StateAddressInfo", "TX", "ZipAddressInfo", "75201"})
        Note = Add(Profiles.Folders("Notes"), "IPM.Post.Note", {"Subject", "Called Ann", "HTMLBody", "<p>Talked</p>"},
                   {"AccountID", "A1", "ContactID", "C1", "Type", "Phone Call", "Activity Date", New Date(2026, 3, 2)})
        Add(Profiles.Folders("Customer Service"), "IPM.Post.CustomerService", {"Subject", "Broken widget"}, {"AccountID", "A1", "ContactID", "C1", "Inquiry Type", "Repair"})
        FromAnn = Add(Inbox, "IPM.Note", {"Subject", "Quote please", "SenderEmailAddress", "ann@acme.com", "SenderName", "Ann Smith", "SenderEmailType", "SMTP",
                                          "Body", "Hello" & vbCrLf & "Call me at 512-555-0142" & vbCrLf & "12 Elm Street"}, {})
        FromBob = Add(Inbox, "IPM.Note", {"Subject", "Intro", "SenderEmailAddress", "bob@leadco.com", "SenderName", "Bob Lee", "SenderEmailType", "SMTP"}, {})
        FromNobody = Add(Inbox, "IPM.Note", {"Subject", "New business", "SenderEmailAddress", "carl@acme.com", "SenderName", "Carl New", "SenderEmailType", "SMTP",
                                             "Body", "Hi" & vbCrLf & "Phone 512-555-0177" & vbCrLf & "9 Oak Road"}, {})
    End Sub

    ' Mono keeps one copy of a registry key per spelling of its path, and the add-in reads its options
    ' under "\\" and "\\\": a value is set under each
    Friend Shared Sub SetOption(name As String, value As String)
        For Each spelling In {"SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook", "SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook"}
            Registry.CurrentUser.CreateSubKey(spelling).SetValue(name, value)
        Next
    End Sub

    ' the pane the add-in docked at start-up
    Private Function FirstPane() As Control
        Dim walk As Func(Of Control, Control) = Function(c)
                                                    For Each k As Control In c.Controls
                                                        If k.GetType().Name = "MyUserControl" Then Return k.Parent
                                                        Dim found = walk(k)
                                                        If found IsNot Nothing Then Return found
                                                    Next
                                                    Return Nothing
                                                End Function
        Return walk(Host.Window)
    End Function

    ' an item saved in the folder with the given fields and user properties (name, value pairs)
    Private Shared Function Add(folder As Object, messageClass As String, fields As Object(), props As Object()) As Object
        Dim item = folder.Items.Add(messageClass)
        For i = 0 To fields.Length - 1 Step 2
            CallByName(item, CStr(fields(i)), CallType.Let, fields(i + 1))
        Next
        For i = 0 To props.Length - 1 Step 2
            item.UserProperties.Add(props(i), If(TypeOf props(i + 1) Is Date, Outlook.OlUserPropertyType.olDateTime, Outlook.OlUserPropertyType.olText)).Value = props(i + 1)
        Next
        item.Save()
        Return item
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Shutdown()
        IO.Directory.Delete(Dir, True)
    End Sub
End Class

Public Class SidePanelTests
    Implements IClassFixture(Of SidePanelFixture), IDisposable

    Private ReadOnly _f As SidePanelFixture
    Private ReadOnly _panel As UserControl

    Public Sub New(f As SidePanelFixture)
        _f = f
        _panel = Panels().First()
    End Sub

    ' what a job displayed is closed unsaved after each test
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each i As Outlook._Inspector In _f.Host.Application.Inspectors
            i.Close(Outlook.OlInspectorClose.olDiscard)
        Next
    End Sub

    ' the side panels docked in the host window
    Private Function Panels() As List(Of UserControl)
        Dim found As New List(Of UserControl)
        Dim walk As Action(Of Control) = Sub(c)
                                             For Each k As Control In c.Controls
                                                 If k.GetType().Name = "MyUserControl" Then found.Add(CType(k, UserControl))
                                                 walk(k)
                                             Next
                                         End Sub
        walk(_f.Host.Window)
        Return found
    End Function

    Private Function Ctl(name As String) As Control
        Return _panel.Controls.Find(name, True).Single()
    End Function

    Private Function Pane() As Control
        Return _panel.Parent
    End Function

    ' raises a control's event as Windows Forms does (OnClick, OnMouseHover …)
    Private Shared Sub Raise(c As Object, method As String, Optional e As EventArgs = Nothing)
        c.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {If(e, EventArgs.Empty).GetType()}, Nothing).Invoke(c, {If(e, EventArgs.Empty)})
    End Sub

    ' the explorer shows the folder with the item selected, as clicking it in Outlook does
    Private Sub SelectItem(folder As Object, item As Object)
        Dim explorer = _f.Host.Application.ActiveExplorer()
        explorer.CurrentFolder = folder
        explorer.AddToSelection(item)
    End Sub

    Private Function Shown() As List(Of Object)
        Dim items As New List(Of Object)
        For Each i In _f.Host.Application.Inspectors
            items.Add(i.CurrentItem)
        Next
        Return items
    End Function

    Private Shared Function Prop(item As Object, name As String) As Object
        Return item.UserProperties.Find(name)?.Value
    End Function

    <Fact>
    Public Sub StartupDocksHiddenPaneAndLaterExplorersGetTheirOwn()
        Assert.Same(_f.StartPane, Pane())
        Assert.False(_f.StartPaneShown)
        Assert.Equal(335, Pane().Width)
        Assert.Equal("JalviLin", Pane().Controls.OfType(Of Label)().Single().Text)
        Dim second = _f.Host.Application.Explorers.Add(_f.Inbox)
        Try
            Assert.Equal(2, Panels().Count)
            Assert.True(Panels().Last().Parent.Visible)
            Assert.Equal("SalesOutlook Side Panel", Panels().Last().Parent.Controls.OfType(Of Label)().Single().Text)
        Finally
            second.Close()
            _f.Host.Application.Explorers.Item(1).Activate()
        End Try
    End Sub
    <Fact>
    Public Sub LogonMarksTheAddInLoaded()
        Assert.Equal(New Byte(23) {}, Registry.CurrentUser.OpenSubKey(SidePanelFixture.LogonKey).GetValue("1"))
    End Sub

    <Fact>
    Public Sub MailFromKnownContactFillsThePanel()
        SelectItem(_f.Inbox, _f.FromAnn)
        Assert.True(Pane().Visible)
        Assert.Equal({"Ann Smith", "ann@acme.com", "Acme Corp", "555-0101", "555-0102", "2 Side St", "Austin, TX 78702"},
                     {"LinkLabel1", "Label2", "LinkLabel3", "Label3", "Label4", "Label5", "Label6"}.Select(Function(n) Ctl(n).Text))
        Assert.False(Ctl("PictureBox8").Visible)
    End Sub

    <Fact>
    Public Sub MailFromLeadIsFoundInLeads()
        SelectItem(_f.Inbox, _f.FromBob)
        Assert.Equal("LeadCo", Ctl("LinkLabel3").Text)
        Assert.False(Ctl("PictureBox8").Visible)
    End Sub

    <Fact>
    Public Sub MailFromUnknownSenderOffersNewContact()
        SelectItem(_f.Inbox, _f.FromNobody)
        Assert.Equal("Carl New", Ctl("LinkLabel1").Text)
        Assert.Equal("", Ctl("LinkLabel3").Text)
        Assert.True(Ctl("PictureBox8").Visible)
    End Sub

    <Fact>
    Public Sub SelectedAccountAndOpportunityShowTheirRecords()
        SelectItem(_f.Profiles, _f.Account)
        Assert.Equal({"", "Acme Corp", "555-0100", "Austin, TX 78701"}, {"LinkLabel1", "LinkLabel3", "Label3", "Label6"}.Select(Function(n) Ctl(n).Text))
        SelectItem(_f.Profiles.Folders("Opportunities"), _f.Opportunity)
        Assert.Equal({"Ann Smith", "Acme Corp", "555-0199", "Dallas, TX 75201"}, {"LinkLabel1", "LinkLabel3", "Label3", "Label6"}.Select(Function(n) Ctl(n).Text))
    End Sub

    <Fact>
    Public Sub NonMailFolderHidesThePane()
        SelectItem(_f.Inbox, _f.FromAnn)
        Dim task = _f.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Add()
        task.Subject = "Follow up"
        task.Save()
        SelectItem(_f.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks), task)
        Assert.False(Pane().Visible)
        task.Delete()
    End Sub

    <Fact>
    Public Sub CollapseAndExpandThePane()
        SelectItem(_f.Inbox, _f.FromAnn)
        Dim toggle = CType(Ctl("ToolStrip1"), ToolStrip).Items(0)
        toggle.PerformClick()
        Assert.Equal(2, Pane().Width)
        Assert.False(Ctl("TextBox1").Visible)
        toggle.PerformClick()
        Assert.Equal(335, Pane().Width)
        Assert.True(Ctl("TextBox1").Visible)
    End Sub

    <Fact>
    Public Sub SearchListsMatchesAndAChoiceFillsThePanel()
        SelectItem(_f.Inbox, _f.FromBob)
        Ctl("TextBox1").Text = "Smith"
        Dim list = CType(Ctl("ComboBox1"), ComboBox)
        Assert.Equal("2", Ctl("Label7").Text)
        Assert.Equal({"Ann Smith", "Dana Smithers"}, list.Items.Cast(Of String)().OrderBy(Function(x) x))
        list.SelectedItem = "Dana Smithers"
        Assert.Equal("Dana Smithers", Ctl("TextBox1").Text)
        Assert.Equal({"Dana Smithers", "dana@acme.com", "Acme Corp", ""}, {"LinkLabel1", "Label2", "LinkLabel3", "Label7"}.Select(Function(n) Ctl(n).Text))
    End Sub

    <Fact>
    Public Sub TypingASearchInAnotherMailFolderDoesNotFail()
        Dim sent = _f.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        Dim mail = sent.Items.Add("IPM.Note")
        mail.Subject = "Sent quote"
        mail.Save()
        SelectItem(sent, mail)
        Ctl("TextBox1").Text = "Smith"
        Assert.Equal("Smith", Ctl("TextBox1").Text)
        mail.Delete()
    End Sub

    ' hovering over the tree builds the selected contact's related items
    Private Function Tree() As TreeView
        SelectItem(_f.Inbox, _f.FromAnn)
        Dim t = CType(Ctl("TreeView1"), TreeView)
        Raise(t, "OnMouseHover")
        Return t
    End Function

    <Fact>
    Public Sub HoverBuildsTheRelatedItemsTree()
        Dim t = Tree()
        Assert.Equal({"Notes", "Opportunities", "Customer Service", "Contacts"}, t.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.EndsWith(" - Phone Call-Called Ann", t.Nodes(0).Nodes.Cast(Of TreeNode)().Single().Text)
        Assert.Equal("Big Deal", t.Nodes(1).Nodes(0).Text)
        Assert.Equal("Repair-Broken widget", t.Nodes(2).Nodes(0).Text)
        Assert.Equal({"Ann Smith", "Dana Smithers"}, t.Nodes(3).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub SelectingANotePreviewsIt()
        Dim t = Tree()
        t.SelectedNode = t.Nodes(0).Nodes(0)
        Dim preview = Application.OpenForms.Cast(Of Form)().Single(Function(x) x.Name = "ViewItem")
        Assert.True(preview.Visible)
        Assert.Equal({CStr(New Date(2026, 3, 2)), "Phone Call", "Called Ann"}, {"ActivityDate", "NoteType", "NoteSubject"}.Select(Function(n) preview.Controls.Find(n, True).Single().Text))
        Raise(t, "OnMouseLeave")
        Assert.False(preview.Visible)
        ' the note open by a double-click with an edit not saved yet: selecting it again keeps both
        Raise(t, "OnDoubleClick")
        Dim note = Shown().Single()
        note.Subject = "Called Ann twice"
        t.SelectedNode = t.Nodes(1).Nodes(0)
        t.SelectedNode = t.Nodes(0).Nodes(0)
        Assert.Equal({"Called Ann twice"}, Shown().Select(Function(x) CStr(x.Subject)))
        note.Close(Outlook.OlInspectorClose.olDiscard)
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheItem()
        Dim t = Tree()
        t.SelectedNode = t.Nodes(1).Nodes(0)
        Raise(t, "OnDoubleClick")
        Assert.Equal("Big Deal", Shown().Single().Subject)
    End Sub

    <Fact>
    Public Sub NameAndAccountLinksOpenTheRecords()
        SelectItem(_f.Inbox, _f.FromAnn)
        Dim name = CType(Ctl("LinkLabel1"), LinkLabel)
        Raise(name, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(name.Links(0)))
        Assert.Equal("Ann Smith", Shown().Single().FullName)
        Dim account = CType(Ctl("LinkLabel3"), LinkLabel)
        Raise(account, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(account.Links(0)))
        Assert.Equal("Acme Corp", Shown().Last().Subject)
    End Sub

    <Fact>
    Public Sub FileTheMailAsANote()
        SelectItem(_f.Inbox, _f.FromAnn)
        Raise(Ctl("PictureBox3"), "OnClick")
        Dim note = Shown().Single()
        Assert.Equal("IPM.Post.Note", note.MessageClass)
        Assert.Equal({"A1", "C1", "Acme Corp", "Ann Smith", "East", "Email (Received)"}, {"AccountID", "ContactID", "Account Name", "Contact Name", "Team", "Type"}.Select(Function(n) Prop(note, n)))
        Assert.Equal("Quote please", note.Subject)
        Assert.Equal(1, note.Attachments.Count)
    End Sub

    <Fact>
    Public Sub FiledMailIsArchivedAsEmlUnderOneDrive()
        Dim oneDrive = IO.Path.Combine(_f.Dir, "OneDrive")
        SidePanelFixture.SetOption("OneDrivePath", oneDrive)
        Try
            SelectItem(_f.Inbox, _f.FromAnn)
            Raise(Ctl("PictureBox3"), "OnClick")
        Finally
            SidePanelFixture.SetOption("OneDrivePath", "")
        End Try
        Dim note = Shown().Single()
        Dim file = IO.Directory.GetFiles(IO.Path.Combine(oneDrive, "Acme Corp"), "*.eml").Single()
        Assert.StartsWith("Acme Corp-Sent-Ann Smith-Quote please-", IO.Path.GetFileName(file))
        Assert.Equal("\Acme Corp\" & IO.Path.GetFileName(file), Prop(note, "OneDriveAttachment"))
        Assert.Equal(0, note.Attachments.Count)
    End Sub

    <Fact>
    Public Sub NewOpportunityFromTheMail()
        SelectItem(_f.Inbox, _f.FromAnn)
        Raise(Ctl("Opp"), "OnClick")
        Dim opp = Shown().Single(Function(x) x.MessageClass = "IPM.Post.Opportunity")
        Assert.Equal({"Quote please", "A1", "C1", "Acme Corp", "Ann Smith"}, {"Opportunity Name", "AccountID", "ContactID", "Account Name", "Contact Name"}.Select(Function(n) Prop(opp, n)))
        Dim note = Shown().Single(Function(x) x.MessageClass = "IPM.Post.Note")
        Assert.Equal(1, note.Attachments.Count)
        Assert.Equal({"Acme Corp", "Ann Smith"}, {"Account Name", "Contact Name"}.Select(Function(n) Prop(note, n)))
    End Sub

    <Fact>
    Public Sub NewInquiryFromTheMail()
        SelectItem(_f.Inbox, _f.FromAnn)
        Raise(Ctl("Inquiry"), "OnClick")
        Dim inquiry = Shown().Single()
        Assert.Equal("IPM.Post.CustomerService", inquiry.MessageClass)
        Assert.Equal({"---Please Select a Type---", "C1", "Acme Corp"}, {"Inquiry Type", "ContactID", "Account Name"}.Select(Function(n) Prop(inquiry, n)))
        Assert.Equal("Quote please", inquiry.Subject)
    End Sub

    <Fact>
    Public Sub NewAppointmentAndTaskFromTheMail()
        SelectItem(_f.Inbox, _f.FromAnn)
        Raise(Ctl("Appt"), "OnClick")
        Raise(Ctl("Task"), "OnClick")
        Dim appt = Shown().Single(Function(x) x.MessageClass = "IPM.Appointment.SalesOutlookAppt")
        Dim task = Shown().Single(Function(x) x.MessageClass = "IPM.Task.SalesOutlookTask")
        For Each item In {appt, task}
            Assert.Equal("Acme Corp Ann Smith 555-0101 Austin", item.Subject)
            Assert.Equal({"A1", "C1", "Acme Corp"}, {"AccountID", "ContactID", "Account Name"}.Select(Function(n) Prop(item, n)))
        Next
        Assert.Equal(1, appt.Attachments.Count)
    End Sub

    <Fact>
    Public Sub NewContactFromUnknownSender()
        SelectItem(_f.Inbox, _f.FromNobody)
        ' the dialog asking Account Contact or Lead is answered as the user would
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Name = "ContactSelection")
                                    If dialog Is Nothing Then Return
                                    answer.Stop()
                                    CType(dialog.Controls("Button1"), Button).PerformClick()
                                End Sub
        answer.Start()
        Raise(Ctl("PictureBox8"), "OnClick")
        Dim contact = Shown().Single(Function(x) x.MessageClass = "IPM.Contact.Account Contact")
        Assert.Equal({"Carl New", "carl@acme.com", "Acme Corp", "9 Oak Road"}, {contact.FullName, contact.Email1Address, contact.CompanyName, contact.BusinessAddress})
        Assert.Equal("A1", Prop(contact, "AccountID"))
        Assert.Matches("^\{[0-9a-f-]{36}\}$", CStr(Prop(contact, "ContactID")))
        Dim note = Shown().Single(Function(x) x.MessageClass = "IPM.Post.Note")
        Assert.Equal({Prop(contact, "ContactID"), "Carl New", "New business"}, {Prop(note, "ContactID"), Prop(note, "Contact Name"), note.Subject})
    End Sub

    <Fact>
    Public Sub SaveSettingsStoresSplitterAndWidth()
        SelectItem(_f.Inbox, _f.FromAnn)
        CType(Ctl("SplitContainer1"), SplitContainer).SplitterDistance = 210
        Raise(Ctl("PictureBox1"), "OnClick")
        Assert.Equal({"210", "335"}, {"SidePanelHeight", "SidePanelWidth"}.Select(Function(n) Registry.CurrentUser.OpenSubKey("SOFTWARE\\SalesOutlook").GetValue(n)))
    End Sub
End Class
