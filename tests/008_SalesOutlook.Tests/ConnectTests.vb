Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The services of SalesOutlook.Connect as Outlook forms and the other parts reach them
' (CreateObject("SalesOutlook.Connect")), on the CRM mailbox of MailboxTest.
Public Class ConnectTests
    Inherits MailboxTest

    Private ReadOnly Connect As Object = CreateObject("SalesOutlook.Connect")

    Public Sub New()
        ' Connect reads the JalviLin-branded settings
        Dim key = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\JalviLin")
        key.SetValue("AccountProfileFolderID", Host)
        key.SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
        key.SetValue("UserName", "Bob")
        key.SetValue("EnableDesktopSearch", "0")
        Directory.CreateDirectory(Path.Combine(Dir, "JalviLin"))
    End Sub

    Public Overrides Sub Dispose()
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        MyBase.Dispose()
    End Sub

    Private Shared Function Label(form As Form, name As String) As String
        Return form.Controls(name).Text
    End Function

    ' Job 24: the report is loaded with the record's ids as parameters and shown; the .rpt copy goes
    <Fact>
    Public Sub ShowsACrystalReportForARecord()
        Dim rpt = Path.Combine(Dir, "Sales.rpt")
        File.WriteAllText(rpt, "report")
        Connect.runReportC(rpt, "Sales", "server", "A1", "A1", "C1", "O1", "Q1", "Account Profiles\Notes", "IPM.Post.Report")
        Dim viewer = Application.OpenForms.OfType(Of SalesOutlook.frmDispRpt11)().Single()
        Assert.EndsWith(" - Sales", viewer.Text)
        Assert.Equal("C1", Label(viewer, "mContactID"))
        Assert.Equal("IPM.Post.Report", Label(viewer, "mMessageClass"))
        Assert.False(File.Exists(rpt))
    End Sub

    ' Job 25: "Yes" in the save dialog exports the viewed report and posts it with the record's ids
    ' and the account's name in the target folder
    <Fact>
    Public Sub SavesTheViewedReportIntoOutlook()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme", "Team=East")
        Dim rpt = Path.Combine(Dir, "Sales.rpt")
        File.WriteAllText(rpt, "report")
        Connect.runReportC(rpt, "Sales", "server", "A1", "A1", "C1", "O1", "Q1", "Account Profiles\Notes", "IPM.Post.Report")
        Dim dialog As New SalesOutlook.frmDocType()
        GetType(SalesOutlook.frmDocType).GetMethod("Button1_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, {Nothing, EventArgs.Empty})
        Dim post As Object = Saved("Notes").Items.Find("[MessageClass] = 'IPM.Post.Report'")
        Assert.Equal("A1", Prop(post, "AccountID"))
        Assert.Equal("PDF Report", Prop(post, "Type"))
        Assert.Equal("Acme", Prop(post, "Account Name"))
        Dim exported = Path.Combine(Dir, "export.txt")
        post.Attachments.Item(1).SaveAsFile(exported)
        Assert.Contains("PortableDocFormat", File.ReadAllText(exported))
        Assert.False(File.Exists(Path.Combine(Dir, "Sales.Pdf")))
    End Sub

    ' the view control of an Outlook form, as BuildDASL sets it
    Public Class ViewControl
        Public Property Filter As String = ""
        Public Property FilterAppend As String = ""
        Public Property Folder As String
        Public Property View As String
    End Class

    ' Job 26: behind the licence check (here a demo setup post in its first days) the view control
    ' shows the folder filtered on the field
    <Fact>
    Public Sub FiltersTheViewControlOnceTheLicenceHolds()
        Item(Saved().Parent.Items, "IPM.Post.JalviLinSetup", "Account Name=JalviLin Demo", "Number of users=5", "Team=Bob")
        Dim list As New ViewControl()
        Dim dasl As String = Connect.BuildDASL("AccountID", "A1", "", Nothing, list, "By Company", "\\SalesOutlook\Account Profiles\Notes")
        Assert.Equal("""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" Like '%A1%'", dasl)
        Assert.Equal(dasl, list.Filter)
        Assert.Equal("By Company", list.View)
    End Sub

    ' Job 27: SQL over a folder's items, and the drop-down cache of the INI file
    <Fact>
    Public Sub AnswersSqlOverAFolderAndTheDropDownCache()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme")
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A2", "Account Name=Zeta")
        Dim rs As Object = Connect.GetServerRecordset(Folder(), "SELECT ""Account Name"" FROM Folder WHERE ""AccountID"" = 'A2'")
        Assert.Equal("Zeta", rs.Fields("Account Name").Value)
        File.WriteAllText(Path.Combine(Dir, "JalviLin", "SOFolderDropDowns.ini"), "[Status]" & vbCrLf & "Prospect=1" & vbCrLf & "Customer=1" & vbCrLf)
        Assert.Equal({"Customer", "Prospect"}, CType(Connect.GetDropDownsCache("Status"), Object()))
    End Sub
End Class
