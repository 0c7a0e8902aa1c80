Imports Xunit
Imports System.Windows.Forms
Imports Microsoft.Win32

' The contact history region as Outlook (the add-in host) creates it for a displayed contact, over
' a small mailbox and a small Constant Contact data file.
Public Class ContactHistoryTests
    Implements IDisposable

    Private Const Key As String = "HKEY_CURRENT_USER\SOFTWARE\JalviLin"
    Private ReadOnly _dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "talrator-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _host As OfficeHost.Host
    Private ReadOnly _addIn As Microsoft.Office.Tools.Outlook.OutlookAddInBase
    Private ReadOnly _shown As New List(Of Object)

    Public Sub New()
        IO.Directory.CreateDirectory(_dir)
        IO.File.Copy("crm-store.xml", IO.Path.Combine(_dir, "store.xml"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", IO.Path.Combine(_dir, "store.xml"))
        IO.File.WriteAllText(IO.Path.Combine(_dir, "ctct.xml"),
            "<ctct><campaign id='1' name='Spring Offer' lastRun='2026-03-02'/><campaign id='2' name='Summer News' lastRun='2026-06-15'/>" &
            "<contact id='101' email='ann@example.com'><activity campaign='1' type='send'/><activity campaign='1' type='open'/>" &
            "<activity campaign='1' type='open'/><activity campaign='1' type='click'/><activity campaign='2' type='send'/>" &
            "<activity campaign='2' type='forward'/><activity campaign='2' type='unsubscribe'/></contact></ctct>")
        Environment.SetEnvironmentVariable("CTCT_DATA", IO.Path.Combine(_dir, "ctct.xml"))
        _host = New OfficeHost.Host()
        _addIn = CType(_host.Load("TalraTor.dll"), Microsoft.Office.Tools.Outlook.OutlookAddInBase)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each contact In _shown
            CType(contact.GetInspector, Microsoft.Office.Interop.Outlook._Inspector).Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard)
        Next
        IO.Directory.Delete(_dir, True)
    End Sub

    ' an Account Contact saved in the mailbox and displayed: the region the host made in its window
    Private Function ShowContact(email As String) As Control
        Dim contact = _host.Application.Session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account")
        contact.Email1Address = email
        contact.Save()
        contact.Display()
        _shown.Add(contact)
        Return CType(_addIn.GetFormRegions().Last(), Control)
    End Function

    Private Shared Function Rows(region As Control) As List(Of String)
        Return CType(region.Controls("ContactHistoryGrid"), DataGridView).Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Take(8).Select(Function(c) CStr(c.Value)))).ToList()
    End Function

    <Fact>
    Public Sub ShowsCampaignHistoryOfKnownContact()
        Registry.SetValue(Key, "ConstantContactToken", "token-1")
        Dim region = ShowContact("ann@example.com")
        Assert.Equal({New Date(2026, 3, 2).ToShortDateString() & "|Spring Offer|ann@example.com|2|1|0|1|0",
                      New Date(2026, 6, 15).ToShortDateString() & "|Summer News|ann@example.com|0|0|1|1|1"}, Rows(region))
        Assert.False(region.Controls("SaveToken").Visible)
    End Sub

    <Fact>
    Public Sub UnknownContactIsReportedNotFound()
        Registry.SetValue(Key, "ConstantContactToken", "token-1")
        Dim region = ShowContact("nobody@example.com")
        Assert.Empty(Rows(region))
        Assert.Equal("Contact was not found in Constant Contact History", region.Controls("Label1").Text)
    End Sub

    <Fact>
    Public Sub FailedHistoryLookupIsReported()
        Registry.SetValue(Key, "ConstantContactToken", "token-1")
        IO.File.WriteAllText(IO.Path.Combine(_dir, "ctct.xml"), "<ctct><contact id='101' email='ann@example.com'><activity campaign='9' type='send'/></contact></ctct>")
        Dim region = ShowContact("ann@example.com")
        Assert.Empty(Rows(region))
        Assert.Equal("Constant Contact History could not be loaded: Campaign 9 not found", region.Controls("Label1").Text)
    End Sub

    <Fact>
    Public Sub WithoutTokenAsksForIt()
        Registry.SetValue(Key, "ConstantContactToken", "")
        Dim region = ShowContact("ann@example.com")
        Assert.True(region.Controls("GetToken").Visible)
        Assert.True(region.Controls("ConstantContactToken").Visible)
        Assert.Empty(Rows(region))
    End Sub

    <Fact>
    Public Sub SavedTokenIsStoredAndTheHistoryShows()
        Registry.SetValue(Key, "ConstantContactToken", "")
        Dim region = ShowContact("ann@example.com")
        region.Controls("ConstantContactToken").Text = "token-2"
        CType(region.Controls("SaveToken"), Button).PerformClick()
        Assert.Equal("token-2", Registry.GetValue(Key, "ConstantContactToken", ""))
        Assert.False(region.Controls("ConstantContactToken").Visible)
        Assert.Equal(2, Rows(ShowContact("ann@example.com")).Count)
    End Sub
End Class
