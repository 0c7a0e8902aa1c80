Imports Xunit
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

' Outlook (the add-in host) with the MailChimp uploader add-in loaded once per test process: its
' task pane (MainScreen) docked in the window, over a small mailbox (contacts Ann Smith, Bob Jones
' and one without an address; in the CRM's Account Contacts Ann; Inbox mail from Ann and from a
' stranger) and a small MailChimp account (audiences Customers and Prospects).
Public Class UploaderFixture
    Implements IDisposable

    Friend Const ApiKey As String = "0123456789abcdef0123456789abcdef-us20"
    Friend ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "mailchimp-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Host As OfficeHost.Host
    Friend ReadOnly Screen As UserControl
    Friend ReadOnly KeyEntryShownAtStart As Boolean
    Friend ReadOnly Contacts, Inbox, Ann, NoMail, FromAnn, FromStranger As Object

    Public Sub New()
        IO.Directory.CreateDirectory(Dir)
        IO.File.Copy("crm-store.xml", IO.Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", IO.Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        Environment.SetEnvironmentVariable("MAILCHIMP_DATA", IO.Path.Combine(Dir, "mailchimp.xml"))
        Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "ConstantContactToken", "")
        Dim options = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        options.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        options.SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
        Host = New OfficeHost.Host()
        Host.Load("ConstantContactJalviLin.dll")
        Host.Start()
        Host.Window.Show()
        Screen = Find(Host.Window)
        KeyEntryShownAtStart = Screen.Controls.Find("GetToken", True)(0).Visible

        Dim session = Host.Application.Session
        Contacts = session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Inbox = session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        Ann = Add(Contacts, "IPM.Contact", {"FullName", "Ann Smith", "FirstName", "Ann", "LastName", "Smith", "Email1Address", "ann@acme.com"})
        Add(Contacts, "IPM.Contact", {"FullName", "Bob Jones", "FirstName", "Bob", "LastName", "Jones", "Email1Address", "bob@beta.com"})
        NoMail = Add(Contacts, "IPM.Contact", {"FullName", "Cy Nomail", "FirstName", "Cy", "LastName", "Nomail"})
        Add(session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000"), "IPM.Contact.Account Contact",
            {"FullName", "Ann Smith", "FirstName", "Ann", "LastName", "Smith", "Email1Address", "ann@acme.com"})
        FromAnn = Add(Inbox, "IPM.Note", {"Subject", "Hello", "SenderEmailAddress", "ann@acme.com", "SenderName", "Ann Smith"})
        FromStranger = Add(Inbox, "IPM.Note", {"Subject", "Offer", "SenderEmailAddress", "sam@other.com", "SenderName", "Sam Other"})
    End Sub

    Private Shared Function Find(parent As Control) As UserControl
        For Each c As Control In parent.Controls
            If c.GetType().Name = "MainScreen" Then Return CType(c, UserControl)
            Dim found = Find(c)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Shared Function Add(folder As Object, messageClass As String, fields As Object()) As Object
        Dim item = folder.Items.Add(messageClass)
        For i = 0 To fields.Length - 1 Step 2
            CallByName(item, CStr(fields(i)), CallType.Let, fields(i + 1))
        Next
        item.Save()
        Return item
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Shutdown()
        IO.Directory.Delete(Dir, True)
    End Sub
End Class

Public Class UploaderTests
    Implements IClassFixture(Of UploaderFixture), IDisposable

    Private ReadOnly _f As UploaderFixture

    ' each test starts from the main panel, with the key stored and a fresh MailChimp account
    Public Sub New(f As UploaderFixture)
        _f = f
        IO.File.WriteAllText(IO.Path.Combine(f.Dir, "mailchimp.xml"),
            "<mailchimp><account apikey='" & UploaderFixture.ApiKey & "'><list id='L1' name='Customers'/><list id='L2' name='Prospects'/></account></mailchimp>")
        ' the first test of the process stores the key; the entry then stays hidden
        If Ctl("SaveToken").Visible Then
            Ctl("ConstantContactToken").Text = UploaderFixture.ApiKey
            Click("SaveToken")
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Ctl("NewList").Visible Then Click("MetroLink6")
        If Ctl("SelectList").Visible Then Click("MetroLink5")
    End Sub

    Private Function Ctl(name As String) As Control
        Return _f.Screen.Controls.Find(name, True).Single()
    End Function

    Private Sub Click(name As String)
        CType(Ctl(name), Button).PerformClick()
    End Sub

    ' the explorer shows the folder with the items selected
    Private Sub SelectItems(folder As Object, ParamArray items As Object())
        Dim explorer = _f.Host.Application.ActiveExplorer()
        explorer.CurrentFolder = folder
        explorer.ClearSelection()
        For Each i In items
            explorer.AddToSelection(i)
        Next
    End Sub

    Private Function Audiences() As List(Of String)
        Return CType(Ctl("CTCTLists"), CheckedListBox).Items.Cast(Of String)().ToList()
    End Function

    ' checks the audience and presses "Select Audience(s)"
    Private Sub Upload(audience As String)
        Dim list = CType(Ctl("CTCTLists"), CheckedListBox)
        list.SetItemChecked(list.Items.IndexOf(audience), True)
        Click("SelectLists")
    End Sub

    ' the members of an audience in the MailChimp data: "email status FNAME LNAME"
    Private Function Members(listId As String) As List(Of String)
        Dim doc = XDocument.Load(IO.Path.Combine(_f.Dir, "mailchimp.xml"))
        Return doc...<list>.Single(Function(l) l.@id = listId).<member>.
            Select(Function(m) m.@email & " " & m.@status & " " & String.Join(" ", m.<merge>.Select(Function(x) x.@value))).OrderBy(Function(x) x).ToList()
    End Function

    <Fact>
    Public Sub SavedKeyIsStoredAndHidesTheKeyEntry()
        Assert.True(_f.KeyEntryShownAtStart)
        Assert.Equal(UploaderFixture.ApiKey, Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "ConstantContactToken", ""))
        Assert.False(Ctl("GetToken").Visible)
        Assert.False(Ctl("ConstantContactToken").Visible)
    End Sub

    <Fact>
    Public Sub ContactSourcesListTheAudiences()
        SelectItems(_f.Contacts, _f.Ann)
        Click("SelctedContacts")
        Assert.True(Ctl("SelectList").Visible)
        Assert.True(Ctl("SelectEmailAll").Visible)
        Assert.Equal({"Customers", "Prospects"}, Audiences())
        Click("MetroLink5")
        Assert.True(Ctl("MainWindow").Visible)
        Click("AllContacts")
        Assert.True(Ctl("SelectList").Visible)
        Assert.False(Ctl("SelectEmailAll").Visible)
    End Sub

    <Fact>
    Public Sub UploadSelectedContacts()
        SelectItems(_f.Contacts, _f.Ann, _f.NoMail)
        Click("SelctedContacts")
        Upload("Customers")
        Assert.Equal({"ann@acme.com subscribed Ann Smith"}, Members("L1"))
        Assert.Empty(Members("L2"))
        Assert.True(Ctl("MainWindow").Visible)
    End Sub

    <Fact>
    Public Sub UploadAllContacts()
        SelectItems(_f.Contacts)
        Click("AllContacts")
        Upload("Prospects")
        Assert.Equal({"ann@acme.com subscribed Ann Smith", "bob@beta.com subscribed Bob Jones"}, Members("L2"))
        Assert.Empty(Members("L1"))
    End Sub

    <Fact>
    Public Sub UploadSendersOfSelectedMails()
        SelectItems(_f.Inbox, _f.FromAnn, _f.FromStranger)
        Click("SelctedContacts")
        Upload("Customers")
        Assert.Equal({"ann@acme.com subscribed Ann Smith"}, Members("L1"))
    End Sub

    <Fact>
    Public Sub CreateAnAudience()
        SelectItems(_f.Contacts, _f.Ann)
        Click("SelctedContacts")
        Click("MetroLink1")
        Assert.True(Ctl("NewList").Visible)
        For Each field In {"ListName|Newsletter", "MyCompany|Acme", "MyCity|Austin", "MyCountry|US", "MyFromEmail|news@acme.com", "MyFromName|Acme News"}
            Ctl(field.Split("|"c)(0)).Text = field.Split("|"c)(1)
        Next
        Click("MetroLink2")
        Dim created = XDocument.Load(IO.Path.Combine(_f.Dir, "mailchimp.xml"))...<list>.Single(Function(l) l.@name = "Newsletter")
        Assert.Equal({"Acme", "Austin", "US", "news@acme.com", "Acme News", "You requested information."}, {created.@company, created.@city, created.@country, created.@fromEmail, created.@fromName, created.@permissionReminder})
        Assert.False(Ctl("NewList").Visible)
        Assert.Equal({"Customers", "Prospects", "Newsletter"}, Audiences())
    End Sub

    <Fact>
    Public Sub SelectAllItemsInTheView()
        SelectItems(_f.Inbox, _f.FromAnn)
        Click("SelctedContacts")
        CType(Ctl("SelectEmailAll"), CheckBox).Checked = True
        Assert.Equal(_f.Inbox.Items.Count, _f.Host.Application.ActiveExplorer().Selection.Count)
        Assert.Equal(2, _f.Host.Application.ActiveExplorer().Selection.Count)
    End Sub
End Class
