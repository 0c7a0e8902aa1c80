Imports Xunit
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

' Outlook (the add-in host) with the info section add-in loaded once per test process, over a small
' CRM mailbox: the account Acme Corp (A1) with its contact Ann Smith (C1), an opportunity, a note, a
' service inquiry, a sticky note, an appointment and a task of Ann; Inbox mail from Ann and from an
' unknown sender. A job runs on a mail selected in the explorer and displayed, with its region.
Public Class InfoSectionFixture
    Implements IDisposable

    Friend Const Options As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook"
    Friend ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "infosection-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Host As OfficeHost.Host
    Friend ReadOnly AddIn As Microsoft.Office.Tools.Outlook.OutlookAddInBase
    Friend ReadOnly Session As Object
    Friend ReadOnly Profiles, Inbox, FromAnn, FromNobody, Account As Object

    Public Sub New()
        IO.Directory.CreateDirectory(IO.Path.Combine(Dir, "SalesOutlook"))
        IO.File.Copy("crm-store.xml", IO.Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", IO.Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        ' the account picker's list (ContactList.List)
        IO.File.WriteAllText(IO.Path.Combine(Dir, "SalesOutlook", "sosystemfolder.ini"),
            "[Account List]" & vbCrLf & "ColumnName1=Account Name" & vbCrLf & "FieldName1={00020329-0000-0000-C000-000000000046},Account Name" & vbCrLf &
            "Folderpath=Account Profiles" & vbCrLf & "RestrictionClause=[Account Name] >= '<<mString>>' AND [Account Name] < '<<UpperLimit>>'" & vbCrLf)
        SetOption("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        SetOption("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        SetOption("EnableDesktopSearch", "0")
        SetOption("OneDrivePath", "")
        Host = New OfficeHost.Host()
        AddIn = CType(Host.Load("SalesOutlookInfosection.dll"), Microsoft.Office.Tools.Outlook.OutlookAddInBase)
        Host.Start()
        Host.Window.Show()
        Session = Host.Application.Session
        Profiles = Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000")
        Inbox = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)

        Account = Add(Profiles, "IPM.Post.Account", {"Subject", "Acme Corp"}, {"Account Name", "Acme Corp", "AccountID", "A1", "AccountPhone", "555-0100",
                      "AccountAddress1", "1 Main St", "AccountCity", "Austin", "AccountState", "TX", "Accountzip", "78701", "Team", "East", "Alignment", "Key"})
        Add(Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact",
            {"FullName", "Ann Smith", "Subject", "Ann Smith", "Email1Address", "ann@acme.com", "CompanyName", "Acme Corp", "BusinessTelephoneNumber", "555-0101", "BusinessAddressCity", "Austin"},
            {"AccountID", "A1", "ContactID", "C1", "Team", "East", "Alignment", "Key"})
        Add(Profiles.Folders("Opportunities"), "IPM.Post.Opportunity", {"Subject", "Big Deal"},
            {"Opportunity Name", "Big Deal", "OppID", "O1", "AccountID", "A1", "ContactID", "C1", "Account Name", "Acme Corp"})
        Add(Profiles.Folders("Notes"), "IPM.Post.Note", {"Subject", "Called Ann", "HTMLBody", "<p>Talked</p>"},
            {"AccountID", "A1", "ContactID", "C1", "Type", "Phone Call", "Activity Date", New Date(2026, 3, 2)})
        Add(Profiles.Folders("Customer Service"), "IPM.Post.CustomerService", {"Subject", "Broken widget"}, {"AccountID", "A1", "ContactID", "C1", "Inquiry Type", "Repair"})
        Add(Profiles.Folders("Sticky Notes"), "IPM.StickyNote", {"Body", "Prefers mornings"}, {"AccountID", "A1"})
        Add(Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar), "IPM.Appointment", {"Subject", "Demo", "Start", New Date(2026, 4, 1, 10, 0, 0)}, {"ContactID", "C1"})
        Add(Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks), "IPM.Task", {"Subject", "Send quote", "DueDate", New Date(2026, 4, 2)}, {"ContactID", "C1"})
        FromAnn = Add(Inbox, "IPM.Note", {"Subject", "Quote please", "SenderEmailAddress", "ann@acme.com", "SenderName", "Ann Smith", "SenderEmailType", "SMTP", "Body", "Hello"}, {})
        FromNobody = Add(Inbox, "IPM.Note", {"Subject", "New business", "SenderEmailAddress", "carl@acme.com", "SenderName", "Carl New", "SenderEmailType", "SMTP",
                                             "Body", "Hi" & vbCrLf & "Phone 512-555-0177" & vbCrLf & "9 Oak Road"}, {})
    End Sub

    Friend Shared Sub SetOption(name As String, value As String)
        Registry.CurrentUser.CreateSubKey(Options).SetValue(name, value)
    End Sub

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

Public Class InfoSectionTests
    Implements IClassFixture(Of InfoSectionFixture), IDisposable

    Private ReadOnly _f As InfoSectionFixture

    Public Sub New(f As InfoSectionFixture)
        _f = f
    End Sub

    ' what a job displayed is closed unsaved after each test
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each i As Outlook._Inspector In _f.Host.Application.Inspectors
            i.Close(Outlook.OlInspectorClose.olDiscard)
        Next
    End Sub

    ' the mail selected in the explorer and displayed: the region the host made below it
    Private Function Show(mail As Object) As UserControl
        Dim explorer = _f.Host.Application.ActiveExplorer()
        explorer.CurrentFolder = _f.Inbox
        explorer.ClearSelection()
        explorer.AddToSelection(mail)
        Dim before = _f.AddIn.GetFormRegions().Count
        mail.Display()
        Return CType(_f.AddIn.GetFormRegions().Skip(before).Single(), UserControl)
    End Function

    Private Shared Function Ctl(region As Control, name As String) As Control
        Return region.Controls(name)
    End Function

    ' raises a control's event as Windows Forms does (OnClick, OnMouseHover …)
    Private Shared Sub Raise(c As Object, method As String, Optional e As EventArgs = Nothing)
        c.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {If(e, EventArgs.Empty).GetType()}, Nothing).Invoke(c, {If(e, EventArgs.Empty)})
    End Sub

    ' the items displayed, other than the mail
    Private Function Shown() As List(Of Object)
        Dim items As New List(Of Object)
        For Each i In _f.Host.Application.Inspectors
            If i.CurrentItem.MessageClass <> "IPM.Note" Then items.Add(i.CurrentItem)
        Next
        Return items
    End Function

    Private Shared Function Prop(item As Object, name As String) As Object
        Return item.UserProperties.Find(name)?.Value
    End Function

    ' answers the next message box titled "SalesOutlook" (modal, so a timer of its loop does it)
    Private Shared Sub Answer(result As DialogResult, Optional thenAct As Action(Of Form) = Nothing)
        Dim timer As New Timer With {.Interval = 100}
        Dim answered = False
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If Not answered AndAlso f.Text = "SalesOutlook" AndAlso f.Visible Then
                                           answered = True
                                           f.DialogResult = result
                                           If thenAct Is Nothing Then timer.Stop()
                                           Return
                                       End If
                                       If answered AndAlso thenAct IsNot Nothing AndAlso f.GetType().Name = "SearchAny" AndAlso f.Visible Then
                                           timer.Stop()
                                           thenAct(f)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub MailFromKnownContactShowsContactAndAccount()
        Dim region = Show(_f.FromAnn)
        Assert.Equal({"Ann Smith", "Acme Corp", "ann@acme.com", "A1", "C1"}, {"LinkLabel1", "LinkLabel3", "Label6", "CurrentAID", "CurrentCID"}.Select(Function(n) Ctl(region, n).Text))
        Assert.False(Ctl(region, "PictureBox1").Visible)
    End Sub

    <Fact>
    Public Sub MailFromUnknownSenderOffersNewContact()
        Dim region = Show(_f.FromNobody)
        Assert.Equal({"Carl New", "", ""}, {"LinkLabel1", "LinkLabel3", "CurrentAID"}.Select(Function(n) Ctl(region, n).Text))
        Assert.True(Ctl(region, "PictureBox1").Visible)
    End Sub

    <Fact>
    Public Sub NoSalesOutlookStoreNoRegion()
        InfoSectionFixture.SetOption("AccountProfileFolderID", "")
        Try
            _f.FromAnn.Display()
            Assert.Empty(_f.AddIn.GetFormRegions())
        Finally
            InfoSectionFixture.SetOption("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        End Try
    End Sub

    Private Function Tree(region As Control) As TreeView
        Dim t = CType(Ctl(region, "TreeView1"), TreeView)
        Raise(t, "OnMouseHover")
        Return t
    End Function

    <Fact>
    Public Sub HoverBuildsTheRelatedItemsTree()
        Dim t = Tree(Show(_f.FromAnn))
        Assert.Equal({"Notes", "Appointments", "Tasks", "Opportunities", "Customer Service", "Sticky Notes", "Contacts"}, t.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        Assert.EndsWith(" - Phone Call-Called Ann", t.Nodes(0).Nodes(0).Text)
        Assert.EndsWith("-Demo", t.Nodes(1).Nodes(0).Text)
        Assert.Equal({"Big Deal", "Repair-Broken widget", "Ann Smith"}, {t.Nodes(3), t.Nodes(4), t.Nodes(6)}.Select(Function(n) n.Nodes(0).Text))
    End Sub

    <Fact>
    Public Sub HoveringANoteOrInquiryPreviewsIt()
        Dim region = Show(_f.FromAnn)
        Dim t = Tree(region)
        t.ExpandAll()
        Dim preview = Function() Application.OpenForms.Cast(Of Form)().Single(Function(x) x.Name = "ViewItem")
        ' the note is open by a double-click with an edit not saved yet: hovering it keeps both
        t.SelectedNode = t.Nodes(0).Nodes(0)
        Raise(t, "OnDoubleClick")
        Dim note = Shown().Single()
        note.Subject = "Called Ann twice"
        For Each node In {t.Nodes(0).Nodes(0), t.Nodes(4).Nodes(0)}
            Cursor.Position = t.PointToScreen(New Drawing.Point(node.Bounds.X + 2, node.Bounds.Y + 2))
            Raise(t, "OnNodeMouseHover", New TreeNodeMouseHoverEventArgs(node))
        Next
        Assert.Equal({"Called Ann twice"}, Shown().Select(Function(x) CStr(x.Subject)))
        note.Close(Outlook.OlInspectorClose.olDiscard)
        Assert.True(preview().Visible)
        Assert.Equal({"Repair", "Broken widget"}, {"NoteType", "NoteSubject"}.Select(Function(n) preview().Controls.Find(n, True).Single().Text))
        Raise(t, "OnMouseLeave")
        Assert.False(preview().Visible)
    End Sub

    <Fact>
    Public Sub DoubleClickOpensTheItem()
        Dim t = Tree(Show(_f.FromAnn))
        t.SelectedNode = t.Nodes(2).Nodes(0)
        Raise(t, "OnDoubleClick")
        Assert.Equal("Send quote", Shown().Single().Subject)
    End Sub

    <Fact>
    Public Sub ContactAndAccountLinksOpenTheRecords()
        Dim region = Show(_f.FromAnn)
        For Each name In {"LinkLabel1", "LinkLabel3"}
            Dim link = CType(Ctl(region, name), LinkLabel)
            Raise(link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
        Next
        Assert.Equal({"Ann Smith", "Acme Corp"}, Shown().Select(Function(x) CStr(x.Subject)))
        ' with no account post of that ID any more, the account link opens nothing
        _f.Account.UserProperties("AccountID").Value = "A0"
        _f.Account.Save()
        Try
            Raise(Ctl(region, "LinkLabel3"), "OnLinkClicked", New LinkLabelLinkClickedEventArgs(CType(Ctl(region, "LinkLabel3"), LinkLabel).Links(0)))
        Finally
            _f.Account.UserProperties("AccountID").Value = "A1"
            _f.Account.Save()
        End Try
        Assert.Equal(2, Shown().Count)
    End Sub

    <Fact>
    Public Sub ContactLinkOfUnknownSenderMakesTheContact()
        Dim region = Show(_f.FromNobody)
        Dim link = CType(Ctl(region, "LinkLabel1"), LinkLabel)
        Answer(DialogResult.No)
        Raise(link, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(link.Links(0)))
        Dim contact = Shown().Single(Function(x) x.MessageClass = "IPM.Contact.Account Contact")
        Assert.Equal({"Carl New", "carl@acme.com", "acme", "9 Oak Road", " 512-555-0177"}, {contact.FullName, contact.Email1Address, contact.CompanyName, contact.BusinessAddress, contact.BusinessTelephoneNumber})
        Dim note = Shown().Single(Function(x) x.MessageClass = "IPM.Post.Note")
        Assert.Equal({Prop(contact, "ContactID"), "Carl New", "New business"}, {Prop(note, "ContactID"), Prop(note, "Contact Name"), note.Subject})
        Assert.Equal(1, note.Attachments.Count)
    End Sub

    <Fact>
    Public Sub NewContactSearchesTheAccount()
        Dim region = Show(_f.FromNobody)
        Answer(DialogResult.Yes, Sub(picker)
                                     Dim grid = CType(picker.Controls.Find("lstItem", True)(0), DataGridView)
                                     grid.ClearSelection()
                                     grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = "Acme Corp").Selected = True
                                     CType(picker.Controls.Find("Button1", True)(0), Button).PerformClick()
                                 End Sub)
        CType(Ctl(region, "PictureBox1"), Button).PerformClick()
        Dim contact = Shown().Single(Function(x) x.MessageClass = "IPM.Contact.Account Contact")
        Assert.Equal({"A1", "Acme Corp", "East"}, {"AccountID", "Account Name", "Team"}.Select(Function(n) Prop(contact, n)))
        Assert.Equal("Acme Corp", contact.CompanyName)
        Assert.Equal("A1", Prop(Shown().Single(Function(x) x.MessageClass = "IPM.Post.Note"), "AccountID"))
    End Sub

    <Fact>
    Public Sub FileTheMailAsANote()
        CType(Ctl(Show(_f.FromAnn), "Note"), Button).PerformClick()
        Dim note = Shown().Single()
        Assert.Equal("IPM.Post.Note", note.MessageClass)
        Assert.Equal({"A1", "C1", "Acme Corp", "Ann Smith", "East", "Email (Received)"}, {"AccountID", "ContactID", "Account Name", "Contact Name", "Team", "Type"}.Select(Function(n) Prop(note, n)))
        Assert.Equal("Quote please", note.Subject)
        Assert.Equal(1, note.Attachments.Count)
    End Sub

    <Fact>
    Public Sub FiledMailIsArchivedAsEmlUnderOneDrive()
        Dim oneDrive = IO.Path.Combine(_f.Dir, "OneDrive")
        InfoSectionFixture.SetOption("OneDrivePath", oneDrive)
        Try
            CType(Ctl(Show(_f.FromAnn), "Note"), Button).PerformClick()
        Finally
            InfoSectionFixture.SetOption("OneDrivePath", "")
        End Try
        Dim note = Shown().Single()
        Dim file = IO.Directory.GetFiles(IO.Path.Combine(oneDrive, "Acme Corp"), "*.eml").Single()
        Assert.StartsWith("Acme Corp-Sent-Ann Smith-Quote please-", IO.Path.GetFileName(file))
        Assert.Equal("\Acme Corp\" & IO.Path.GetFileName(file), Prop(note, "OneDriveAttachment"))
        Assert.Equal(0, note.Attachments.Count)
    End Sub

    ' a mail whose .eml cannot be written (its name is too long for the file system): the note
    ' carries the mail itself, as without OneDrive
    <Fact>
    Public Sub FiledMailThatCannotBeArchivedIsAttached()
        Dim mail = _f.Inbox.Items.Add("IPM.Note")
        mail.Subject = String.Join(" ", Enumerable.Repeat("Коммерческое предложение", 6))
        mail.SenderEmailAddress = "ann@acme.com"
        mail.SenderName = "Ann Smith"
        mail.SenderEmailType = "SMTP"
        mail.Body = "Hello"
        mail.Save()
        InfoSectionFixture.SetOption("OneDrivePath", IO.Path.Combine(_f.Dir, "OneDrive"))
        Try
            CType(Ctl(Show(mail), "Note"), Button).PerformClick()
        Finally
            InfoSectionFixture.SetOption("OneDrivePath", "")
        End Try
        Dim note = Shown().Single()
        Assert.Equal(1, note.Attachments.Count)
        Assert.Equal("", CStr(Prop(note, "OneDriveAttachment")))
    End Sub

    <Fact>
    Public Sub NewOpportunityFromTheMail()
        CType(Ctl(Show(_f.FromAnn), "Opp"), Button).PerformClick()
        Dim opp = Shown().Single(Function(x) x.MessageClass = "IPM.Post.Opportunity")
        Assert.Equal({"Quote please", "A1", "C1", "Acme Corp", "Ann Smith"}, {"Opportunity Name", "AccountID", "ContactID", "Account Name", "Contact Name"}.Select(Function(n) Prop(opp, n)))
        Assert.Equal(1, Shown().Single(Function(x) x.MessageClass = "IPM.Post.Note").Attachments.Count)
    End Sub

    <Fact>
    Public Sub NewInquiryFromTheMail()
        CType(Ctl(Show(_f.FromAnn), "Inquiry"), Button).PerformClick()
        Dim inquiry = Shown().Single()
        Assert.Equal("IPM.Post.CustomerService", inquiry.MessageClass)
        Assert.Equal({"---Please Select a Type---", "C1", "Acme Corp"}, {"Inquiry Type", "ContactID", "Account Name"}.Select(Function(n) Prop(inquiry, n)))
        Assert.Equal("Quote please", inquiry.Subject)
        Assert.Equal(1, inquiry.Attachments.Count)
    End Sub

    <Fact>
    Public Sub NewTaskAndAppointmentFromTheMail()
        Dim region = Show(_f.FromAnn)
        CType(Ctl(region, "Task"), Button).PerformClick()
        CType(Ctl(region, "Appt"), Button).PerformClick()
        Dim task = Shown().Single(Function(x) x.MessageClass = "IPM.Task.SalesOutlookTask")
        Dim appt = Shown().Single(Function(x) x.MessageClass = "IPM.Appointment.SalesOutlookAppt")
        For Each item In {task, appt}
            Assert.Equal("Acme Corp Ann Smith 555-0101 Austin", item.Subject)
            Assert.Equal({"A1", "C1", "Acme Corp", "East"}, {"AccountID", "ContactID", "Account Name", "Team"}.Select(Function(n) Prop(item, n)))
        Next
    End Sub
End Class
