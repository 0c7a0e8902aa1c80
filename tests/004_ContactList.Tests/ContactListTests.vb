Imports System.IO
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The picker as the other parts use it: CreateObject("ContactList.List"), folder and store set,
' searchany shows the list of a small mailbox, the user's pick comes back in slist.
Public Class ContactListTests
    Private Const Store = "CRMSTORE0000000000000000000000000001"
    Private Const Accounts = "FACCOUNTPROFILES000000000000000000000000"
    Private Const Contacts = "FACCACCOUNTCONTACTS000000000000000000000"
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t004-" & Guid.NewGuid().ToString("N"))
    Private Shared ReadOnly Ids As New Dictionary(Of String, String)

    Shared Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "store.xml"))
        File.Copy(Path.Combine(AppContext.BaseDirectory, "crm-store.xml"), Path.Combine(Dir, "store.xml"))
        Const Named = "{00020329-0000-0000-C000-000000000046},"
        File.WriteAllText(Path.Combine(Dir, "SalesOutlook", "sosystemfolder.ini"),
            "[Account List]" & vbCrLf &
            "ColumnName1=Account Name" & vbCrLf & "FieldName1=" & Named & "Account Name" & vbCrLf &
            "ColumnName2=City" & vbCrLf & "FieldName2=" & Named & "City" & vbCrLf &
            "Folderpath=Account Profiles" & vbCrLf &
            "RestrictionClause=[Account Name] >= '<<mString>>' AND [Account Name] < '<<UpperLimit>>'" & vbCrLf &
            "[Contact List]" & vbCrLf &
            "ColumnName1=Name" & vbCrLf & "FieldName1=" & Named & "Contact Name" & vbCrLf &
            "ColumnName2=Account" & vbCrLf & "FieldName2=" & Named & "Account Name" & vbCrLf &
            "Folderpath=Account Profiles\Account Contacts" & vbCrLf &
            "RestrictionClause=[Contact Name] >= '<<mString>>' AND [Contact Name] < '<<UpperLimit>>'" & vbCrLf)
        Dim app As New Outlook.Application
        For Each a In {"Acme|Boston", "Acme West|Denver", "Globex|Springfield"}
            Dim post As Outlook.PostItem = app.Session.GetFolderFromID(Accounts, Store).Items.Add("IPM.Post")
            post.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText).Value = a.Split("|"c)(0)
            post.UserProperties.Add("City", Outlook.OlUserPropertyType.olText).Value = a.Split("|"c)(1)
            post.Save()
            Ids(a.Split("|"c)(0)) = post.EntryID
        Next
        For Each c In {"Ann Lee|Acme", "Bob Ray|Globex"}
            Dim contact As Outlook.ContactItem = app.Session.GetFolderFromID(Contacts, Store).Items.Add("IPM.Contact")
            contact.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText).Value = c.Split("|"c)(0)
            contact.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText).Value = c.Split("|"c)(1)
            contact.Save()
            Ids(c.Split("|"c)(0)) = contact.EntryID
        Next
        ' spelt as the settings window writes it (Mono keeps each spelling a key of its own in a process)
        Dim key = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        key.SetValue("AccountProfileFolderID", Accounts)
        key.SetValue("SalesOutlookStoreID", Store)
    End Sub

    ' runs act on the picker window once it shows (the dialog is modal, so a timer of its loop does it)
    Private Shared Sub WhenShown(act As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of SearchAny)().FirstOrDefault(Function(x) x.Visible)
                                   If f Is Nothing Then Return
                                   timer.Stop()
                                   timer.Dispose()
                                   act(f)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Rows(f As Form) As String()
        Return Find(Of DataGridView)(f, "lstItem").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
    End Function

    ' selects the row whose first column is name and presses Select
    Private Shared Sub Pick(f As Form, name As String)
        Dim grid = Find(Of DataGridView)(f, "lstItem")
        grid.ClearSelection()
        grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = name).Selected = True
        Find(Of Button)(f, "Button1").PerformClick()
    End Sub

    <Fact>
    Public Sub SearchAndPickReturnsTheRecord()
        Dim shown As String() = Nothing
        Dim list As Object = CreateObject("ContactList.List")
        list.storeid = Store
        list.folderid = Accounts
        WhenShown(Sub(f)
                      Find(Of TextBox)(f, "SearchString").Text = "Acme"
                      Find(Of Button)(f, "SearchButton").PerformClick()
                      shown = Rows(f)
                      Pick(f, "Acme West")
                  End Sub)
        list.searchany("Search Accounts", "Account List")
        Assert.Equal({"Acme", "Acme West"}, shown)
        Assert.False(list.DialogCancel)
        Assert.Equal("Acme West", list.slist(0, 0))
        Assert.Equal("Denver", list.slist(0, 2))
        Assert.Equal(Ids("Acme West"), list.slist(0, 7))
    End Sub

    ' a search text with a 9 before its last letter lists the names that start with it
    <Fact>
    Public Sub SearchWithANineBeforeTheLastLetterFindsTheName()
        Dim app As New Outlook.Application
        Dim post As Outlook.PostItem = app.Session.GetFolderFromID(Accounts, Store).Items.Add("IPM.Post")
        post.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText).Value = "Unit 9AB"
        post.Save()
        Dim shown As String() = Nothing
        Dim list As Object = CreateObject("ContactList.List")
        list.storeid = Store
        list.folderid = Accounts
        WhenShown(Sub(f)
                      Find(Of TextBox)(f, "SearchString").Text = "Unit 9A"
                      Find(Of Button)(f, "SearchButton").PerformClick()
                      shown = Rows(f)
                      f.Close()
                  End Sub)
        list.searchany("Search Accounts", "Account List")
        Assert.Equal({"Unit 9AB"}, shown)
    End Sub

    ' A double-click on a row picks it (the event Mono raises) and gives the caller's window back.
    <Fact>
    Public Sub DoubleClickPicksAndLeavesTheCallerEnabled()
        Using caller As New Form
            caller.Show()
            Dim list As Object = CreateObject("ContactList.List")
            list.storeid = Store
            list.folderid = Accounts
            WhenShown(Sub(f)
                          Find(Of TextBox)(f, "SearchString").Text = "Glo"
                          Find(Of Button)(f, "SearchButton").PerformClick()
                          Dim grid = Find(Of DataGridView)(f, "lstItem")
                          grid.Rows(0).Selected = True
                          GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(0, 0)})
                      End Sub)
            list.searchany("Search Accounts", "Account List")
            Assert.False(list.DialogCancel)
            Assert.Equal("Globex", list.slist(0, 0))
            Assert.True(caller.Enabled)
        End Using
    End Sub

    ' (spelt as the C# callers of 015 spell the members)
    <Fact>
    Public Sub ClosingTheWindowCancels()
        Dim list As Object = CreateObject("ContactList.List")
        list.StoreID = Store
        list.FolderID = Accounts
        WhenShown(Sub(f) f.Close())
        list.searchany("Search Accounts", "Account List")
        Assert.True(list.DialogCancel)
    End Sub

    ' The caller's restriction fills the list before it shows; a second list opened later in the
    ' same program is pre-filtered by its own settings.
    <Fact>
    Public Sub RestrictClauseOpensTheListPreFiltered()
        Dim shown As String() = Nothing
        Dim accountList As Object = CreateObject("ContactList.List")
        accountList.storeid = Store
        accountList.folderid = Accounts
        accountList.restrictclause = "[Account Name] = 'Globex'"
        WhenShown(Sub(f)
                      shown = Rows(f)
                      Pick(f, "Globex")
                  End Sub)
        accountList.searchany("Search Accounts", "Account List")
        Assert.Equal({"Globex"}, shown)
        Assert.Equal(Ids("Globex"), accountList.slist(0, 7))

        Dim contactList As Object = CreateObject("ContactList.List")
        contactList.storeid = Store
        contactList.folderid = Contacts
        contactList.restrictclause = "[Account Name] = 'Acme'"
        WhenShown(Sub(f)
                      shown = Rows(f)
                      Pick(f, "Ann Lee")
                  End Sub)
        contactList.searchany("Search Contacts", "Contact List")
        Assert.Equal({"Ann Lee"}, shown)
        Assert.Equal(Ids("Ann Lee"), contactList.slist(0, 7))
    End Sub
End Class
