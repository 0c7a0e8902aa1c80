Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The form regions (issue 24) as Outlook (OfficeHost) makes them when an item of their class is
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

    ' Job 20: a task shown gets the CRM fields and a TaskID; Select Account picks an account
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

    ' Job 21: an appointment's region picks the contact and fills the appointment from it.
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
        Finally
            Close(appt)
        End Try
    End Sub

    ' Job 44: the contact notes panel's factory cancels it, so a contact shows without it.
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
End Class
