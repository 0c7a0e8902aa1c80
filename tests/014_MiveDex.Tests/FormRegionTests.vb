Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The form regions as Outlook (OfficeHost) makes them when an item of their class is
' displayed, with the record picker (ContactList.List) over a small mailbox.
<Collection("AddIn")>
Public Class FormRegionTests
    Implements IDisposable
    Private ReadOnly F As AddInFixture
    Private ReadOnly Session As Outlook.NameSpace
    Private Const Named = "{00020329-0000-0000-C000-000000000046},"
    ' the picker's lists (while a test runs) and the records it made
    Private ReadOnly Ini As String
    Private ReadOnly Made As New List(Of Object)

    Public Sub New(fixture As AddInFixture)
        F = fixture
        Session = F.Host.Application.Session
        Ini = Path.Combine(F.Dir, "appdata", "SalesOutlook", "SOSystemFolder.ini")
        File.WriteAllText(Ini,
            "[Account List]" & vbCrLf & "ColumnName1=Account Name" & vbCrLf & "FieldName1=" & Named & "Account Name" & vbCrLf &
            "Folderpath=Account Profiles" & vbCrLf & "RestrictionClause=[Account Name] >= '<<mString>>' AND [Account Name] < '<<UpperLimit>>'" & vbCrLf &
            "[Contact List]" & vbCrLf & "ColumnName1=Name" & vbCrLf & "FieldName1=" & Named & "Contact Name" & vbCrLf &
            "Folderpath=Account Profiles\Account Contacts" & vbCrLf & "RestrictionClause=[Contact Name] >= '<<mString>>' AND [Contact Name] < '<<UpperLimit>>'" & vbCrLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Ini)
        For Each item In Made
            item.Delete()
        Next
    End Sub

    ' displays the item; the region the host made for it (or Nothing)
    Private Function Show(Of T)(item As Object) As T
        item.Display()
        Return F.AddIn.GetFormRegions().OfType(Of T)().LastOrDefault()
    End Function

    Private Shared Sub Close(item As Object)
        CType(item.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
    End Sub

    Private Shared Function Find(Of T As Control)(c As Control, name As String) As T
        Return CType(c.Controls.Find(name, True)(0), T)
    End Function

    ' picks name in the record picker once it shows (a timer of its modal loop does it)
    Private Shared Sub PickWhenShown(search As String, name As String)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of ContactList.SearchAny)().FirstOrDefault(Function(x) x.Visible)
                                   If f Is Nothing Then Return
                                   timer.Stop()
                                   Pick(f, search, name)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Sub Pick(f As Form, search As String, name As String)
        Find(Of TextBox)(f, "SearchString").Text = search
        Find(Of Button)(f, "SearchButton").PerformClick()
        Dim grid = Find(Of DataGridView)(f, "lstItem")
        grid.ClearSelection()
        grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = name).Selected = True
        Find(Of Button)(f, "Button1").PerformClick()
    End Sub

    ' a task shown gets the CRM fields and a TaskID; Select Account picks an account
    ' through the record picker and copies its name and id onto the task.
    <Fact>
    Public Sub TaskRegionAddsCrmFieldsAndPicksTheAccount()
        Dim account As Outlook.PostItem = Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000").Items.Add("IPM.Post")
        account.UserProperties("Account Name").Value = "Acme"
        account.UserProperties("AccountID").Value = "A-9"
        account.Save()
        Made.Add(account)
        Dim task As Outlook.TaskItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Add()
        task.Subject = "Send brochure"
        Dim region = Show(Of MiveDex.SalesOutlookTask)(task)
        Try
            Assert.NotNull(region)
            Assert.NotEqual("", CStr(task.UserProperties("TaskID").Value))
            Assert.Equal("", CStr(task.UserProperties("AccountID").Value))
            PickWhenShown("Acme", "Acme")
            Find(Of Button)(region, "Account").PerformClick()
            Assert.Equal("A-9", task.UserProperties("AccountID").Value)
            Assert.Equal("Acme", task.UserProperties("Account Name").Value)
            Assert.Equal("Acme", Find(Of Control)(region, "AccountName").Text)
        Finally
            Close(task)
        End Try
    End Sub

    ' an appointment's region picks the contact and fills the appointment from it.
    <Fact>
    Public Sub AppointmentRegionPicksTheContact()
        Dim contact As Outlook.ContactItem = Session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
        contact.FullName = "Kim Orr"
        contact.CompanyName = "Globex"
        contact.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText).Value = "Kim Orr"
        contact.UserProperties("ContactID").Value = "C-K"
        contact.Save()
        Made.Add(contact)
        Dim appt As Outlook.AppointmentItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Add()
        appt.Subject = "Visit"
        Dim region = Show(Of MiveDex.SalesOutlookAppt)(appt)
        Try
            Assert.NotNull(region)
            PickWhenShown("Kim", "Kim Orr")
            Find(Of Button)(region, "ContactButton").PerformClick()
            Assert.Equal("C-K", appt.UserProperties("ContactID").Value)
            Assert.Equal("Kim Orr", appt.UserProperties("Contact Name").Value)
            Assert.StartsWith("Visit Kim Orr Globex", appt.Subject)
            Assert.Equal("Kim Orr", Find(Of Control)(region, "ContactName").Text)
            ' the Account link of an appointment whose account is not found opens nothing
            appt.UserProperties("AccountID").Value = "A-none"
            Dim link = Find(Of LinkLabel)(region, "LinkLabel1")
            link.GetType().GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Finally
            Close(appt)
        End Try
    End Sub

    ' the contact notes panel's factory cancels it, so a contact shows without it.
    <Fact>
    Public Sub ContactNotesPanelIsCancelledByItsFactory()
        Dim contact As Outlook.ContactItem = Session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
        contact.FullName = "Lou Park"
        contact.Save()
        Made.Add(contact)
        Try
            Assert.Null(Show(Of MiveDex.JalviLinContact)(contact))
        Finally
            Close(contact)
        End Try
    End Sub
    ' a saved record of a CRM folder with one user property
    Private Function Record(folderId As String, cls As String, prop As String, value As String) As Object
        Dim item As Object = Session.GetFolderFromID(folderId).Items.Add(cls)
        item.UserProperties.Add(prop, Outlook.OlUserPropertyType.olText).Value = value
        item.Save()
        Made.Add(item)
        Return item
    End Function

    ' the item shown in the last inspector opened, closed again
    Private Function LastOpened() As Object
        Dim inspectors = F.Host.Application.Inspectors
        Dim item = inspectors(inspectors.Count).CurrentItem
        Close(item)
        Return item
    End Function

    Private Shared Sub ClickLink(link As LinkLabel)
        link.GetType().GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
    End Sub

    ' the task region's links open the linked account, contact, opportunity and inquiry;
    ' Follow Up opens a copy of the task with the same links and its own TaskID.
    <Fact>
    Public Sub TaskRegionLinksOpenTheLinkedItemsAndFollowUp()
        Dim linked = {Record("FACCOUNTPROFILES000000000000000000000000", "IPM.Post", "AccountID", "A-L"),
                      Record("FACCACCOUNTCONTACTS000000000000000000000", "IPM.Contact.Account Contact", "ContactID", "C-L"),
                      Record("FACCOPPORTUNITIES00000000000000000000000", "IPM.Post", "OppID", "O-L"),
                      Record("FACCCUSTOMERSERVICE000000000000000000000", "IPM.Post", "Inquiry ID", "I-L")}
        Dim task As Outlook.TaskItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Add()
        task.Subject = "Linked"
        For Each kv In {"TaskID=T-L", "AccountID=A-L", "ContactID=C-L", "OppID=O-L", "Inquiry ID=I-L"}
            task.UserProperties.Add(kv.Split("="c)(0), Outlook.OlUserPropertyType.olText).Value = kv.Split("="c)(1)
        Next
        task.Save()
        Made.Add(task)
        Dim region = Show(Of MiveDex.SalesOutlookTask)(task)
        Try
            Dim links = {"LinkLabel1", "Contact", "Opportunity", "Inquiry"}
            For i = 0 To 3
                ClickLink(Find(Of LinkLabel)(region, links(i)))
                Assert.Equal(CStr(linked(i).EntryID), CStr(LastOpened().EntryID))
            Next
            Find(Of Button)(region, "FollowUpTask").PerformClick()
            Dim followUp As Outlook.TaskItem = LastOpened()
            Made.Add(followUp)
            Assert.NotEqual(task.EntryID, followUp.EntryID)
            Assert.Equal("Linked", followUp.Subject)
            Assert.Equal("C-L", followUp.UserProperties("ContactID").Value)
            Assert.Equal(followUp.EntryID, followUp.UserProperties("TaskID").Value)
        Finally
            Close(task)
        End Try
    End Sub

    ' on an unlinked appointment Create Contact opens a new contact and, once it is
    ' saved, its timer fills the appointment from it; Invite Contact then makes it a meeting with
    ' that contact.
    <Fact>
    Public Sub AppointmentRegionCreatesAndInvitesTheContact()
        Dim appt As Outlook.AppointmentItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Add()
        appt.Subject = "Demo"
        Dim region = Show(Of MiveDex.SalesOutlookAppt)(appt)
        Try
            Find(Of Button)(region, "ContactCreate").PerformClick()
            Dim created As Outlook.ContactItem = LastOpened()
            Assert.Equal(created.UserProperties("ContactID").Value, appt.UserProperties("ContactID").Value)
            created.FirstName = "Ned"
            created.LastName = "Obi"
            created.CompanyName = "Initech"
            created.Email1Address = "ned@initech.example"
            created.Save()
            Made.Add(created)
            Dim until = Now.AddSeconds(5)
            While CStr(appt.UserProperties("Contact Name").Value) <> "Ned Obi" AndAlso Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal("Ned Obi", appt.UserProperties("Contact Name").Value)
            Assert.Equal("Initech", appt.UserProperties("Account Name").Value)
            Assert.StartsWith("Ned Obi Initech", appt.Subject)
            Assert.Equal("Ned Obi", Find(Of Control)(region, "ContactName").Text)

            Find(Of Button)(region, "InviteContact").PerformClick()
            Assert.Equal(Outlook.OlMeetingStatus.olMeeting, appt.MeetingStatus)
            Assert.Equal("ned@initech.example", appt.Recipients(1).Address)
        Finally
            Close(appt)
        End Try
    End Sub
End Class
