Imports System.IO
Imports System.IO.Compression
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

    ' a template in the CRM's root folder (its file's parts: name, XML, name, XML …), and the Drop
    ' Downs mapping of each form field or cell to a field ("Name=Other=where[,key]")
    Private Sub Template(subject As String, parts As String(), ParamArray maps As String())
        Dim file = Path.Combine(Dir, subject)
        Using zip = ZipFile.Open(file, ZipArchiveMode.Create)
            For i = 0 To parts.Length - 1 Step 2
                Using w As New StreamWriter(zip.CreateEntry(parts(i)).Open())
                    w.Write(parts(i + 1))
                End Using
            Next
        End Using
        Dim doc As Object = Folder().Parent.Items.Add("IPM.Document")
        doc.Subject = subject
        doc.Attachments.Add(file)
        doc.Save()
        IO.File.Delete(file)
        For Each m In maps
            Dim f = m.Split("="c)
            Dim map = Item(Folder("Drop Downs").Items, "IPM.Post", "RecordType=Document Management Fields", ".Subject=" & f(0), "Other=" & f(1))
            map.UserProperties.Add("Product Group", Outlook.OlUserPropertyType.olKeywords).Value = f(2).Split(","c)
            map.Save()
        Next
    End Sub

    ' a Word text form field (and the bookmark of its name) showing "name"
    Private Shared Function FormField(name As String) As String
        Return "<w:bookmarkStart w:id=""" & name & """ w:name=""" & name & """/><w:r><w:fldChar w:fldCharType=""begin""><w:ffData><w:name w:val=""" & name & """/><w:textInput/></w:ffData></w:fldChar></w:r>" &
               "<w:r><w:instrText> FORMTEXT </w:instrText></w:r><w:r><w:fldChar w:fldCharType=""separate""/></w:r><w:r><w:t>name</w:t></w:r><w:r><w:fldChar w:fldCharType=""end""/></w:r><w:bookmarkEnd w:id=""" & name & """/>"
    End Function

    ' Connect.ShowList as an Outlook form calls it for its item, the template chosen in the list
    ' and Load pressed
    Private Sub FillFromList(listType As String, record As Object, template As String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal AndAlso x.Visible).ToList()
                                   Dim load = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Name = "LoadDocument")
                                   If load IsNot Nothing Then CType(f.Controls("List1"), ListBox).SelectedItem = template
                                   If load IsNot Nothing Then f.BeginInvoke(Sub() load.PerformClick()) Else f.Close()
                               Next
                           End Sub
        t.Start()
        Application.DoEvents() ' what earlier tests left in the queue
        Connect.ShowList(listType, "Account Profiles\Documents", record)
        t.Stop()
    End Sub

    ' a Word template from the document list, its bookmarks filled from the note and from
    ' the note's account; Word is left open showing it
    <Fact>
    Public Sub FillsAWordTemplateFromTheRecord()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme", "AccountCity=Springfield")
        Dim note = Item(Folder("Notes").Items, "IPM.Post.Note", "AccountID=A1", "Contact Name=Jane Doe")
        Template("Letter.doc", {"word/document.xml",
                 "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" &
                 "<w:p><w:r><w:t xml:space=""preserve"">Dear </w:t></w:r>" & FormField("Contact") & "</w:p>" &
                 "<w:p><w:r><w:t xml:space=""preserve"">of </w:t></w:r>" & FormField("City") & "</w:p><w:p>" & FormField("UserName") & "</w:p></w:body></w:document>"},
                 "Contact=Contact Name=Notes", "City=AccountCity=Account Profiles,AccountID")
        FillFromList("DOCUMENT", note, "Letter.doc")
        Dim word = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Letter.doc - Word")
        Assert.Equal("Dear Jane Doe" & vbCrLf & "of Springfield" & vbCrLf & "Bob", word.Controls(0).Text)
    End Sub

    ' the record's key value with an apostrophe still finds the account the field is read from
    <Fact>
    Public Sub FillsAWordTemplateFromAnAccountWhoseKeyHasAnApostrophe()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=O'Brien Farms", "AccountCity=Springfield")
        Dim note = Item(Folder("Notes").Items, "IPM.Post.Note", "AccountID=A1", "Account Name=O'Brien Farms")
        Template("Farm.doc", {"word/document.xml",
                 "<w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body><w:p>" & FormField("City") & "</w:p></w:body></w:document>"},
                 "City=AccountCity=Account Profiles,Account Name")
        FillFromList("DOCUMENT", note, "Farm.doc")
        Dim word = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Farm.doc - Word")
        Assert.Equal("Springfield", word.Controls(0).Text)
    End Sub

    ' an Excel template from the spreadsheet-only list, its named cells filled from the
    ' note's account and the user's settings; Excel is left showing it
    <Fact>
    Public Sub FillsASpreadsheetTemplateFromTheRecord()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme")
        Dim note = Item(Folder("Notes").Items, "IPM.Post.Note", "AccountID=A1")
        Const S = "xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"""
        Template("Prices.xlsx", {"xl/workbook.xml", "<workbook " & S & "><definedNames><definedName name=""Company"">Sheet1!$B$1</definedName>" &
                 "<definedName name=""UserName"">Sheet1!$B$2</definedName></definedNames></workbook>",
                 "xl/worksheets/sheet1.xml", "<worksheet " & S & "><sheetData><row r=""1""><c r=""A1"" t=""inlineStr""><is><t>Quote for</t></is></c></row></sheetData></worksheet>"},
                 "Company=Account Name=Account Profiles,AccountID")
        FillFromList("SPREADSHEETONLY", note, "Prices.xlsx")
        Dim excel = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Excel")
        Assert.True(excel.Visible)
        Assert.Equal({"A1: Quote for", "B1: Acme", "B2: Bob"}, CType(excel.Controls(0), ListBox).Items.Cast(Of String)().Skip(1).Take(3).Select(Function(l) l.Trim()))
        excel.Close()
    End Sub

    ' the report is loaded with the record's ids as parameters and shown; the .rpt copy goes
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

    ' "Yes" in the save dialog exports the viewed report and posts it with the record's ids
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

    ' behind the licence check (here a demo setup post in its first days) the view control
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

    ' SQL over a folder's items, and the drop-down cache of the INI file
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
