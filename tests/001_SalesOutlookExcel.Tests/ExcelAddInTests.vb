Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel
Imports Outlook = Microsoft.Office.Interop.Outlook

' The Excel add-in as Excel (OfficeHost) loads it, with a workbook made here (row 1 headers, two
' contacts) and a small CRM mailbox (one account, one e-mail blast template) searched through a
' small sosystemfolder.ini.
Public Class ExcelAddInTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "t001-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _host As OfficeHost.Host
    Private ReadOnly _excel As Excel.Application
    Private ReadOnly _account As Object
    ' the account's name, new in each test: the mailbox of the process keeps earlier tests' items
    Private ReadOnly _name As String = "Acme " & Guid.NewGuid().ToString("N").Substring(0, 6)
    Private ReadOnly _presses As New List(Of Process)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_dir, "SalesOutlook"))
        Environment.SetEnvironmentVariable("APPDATA", _dir)
        File.Copy("crm-store.xml", Path.Combine(_dir, "store.xml"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(_dir, "store.xml"))
        File.WriteAllText(Path.Combine(_dir, "SalesOutlook", "sosystemfolder.ini"),
            "[Account Profiles]" & vbLf & "Display in=FIND" & vbLf & "FindDefinition=Find Accounts" & vbLf &
            "[Find Accounts]" & vbLf & "ColumnName1=Account" & vbLf & "FieldName1=&H0037001E" & vbLf &
            "ColumnName2=Manager" & vbLf & "FieldName2={00020329-0000-0000-C000-000000000046},Account Manager" & vbLf &
            "Folderpath=Account Profiles" & vbLf & "RestrictionClause=[Subject] >= '<<mString>>' And [Subject] < '<<UpperLimit>>'" & vbLf)
        ' the search forms and the blast spell the key differently (Mono keeps them apart in a process)
        For Each key In {"SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook", "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook"}
            Dim k = Registry.CurrentUser.CreateSubKey(key)
            k.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
            k.SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
            k.SetValue("EnableDesktopSearch", "0")
            k.SetValue("UserName", "Bob Seller")
            k.SetValue("UserClosing", "Regards")
            For Each v In {"UserCompanyAddress", "UserCompanyAddress2", "UserCompanyAddress3", "UserPhoneOffice", "UserPhoneCell", "UserEmail1"}
                k.SetValue(v, "")
            Next
        Next
        _host = New OfficeHost.Host()
        _host.Load("SalesOutlookExcel.dll")
        _excel = CType(_host.GetService(GetType(Excel.Application)), Excel.Application)
        Dim book = Path.Combine(_dir, "Contacts.xlsx")
        Using zip = ZipFile.Open(book, ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("xl/worksheets/sheet1.xml").Open())
                Dim rows = {"First|Last|Email|Company", "Ann|Lee|ann@example.com|Acme Corp", "Tom|Kay|tom@example.com|Kay Ltd"}
                w.Write("<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>" &
                        String.Concat(rows.Select(Function(r, i) "<row r=""" & (i + 1) & """>" & String.Concat(r.Split("|"c).Select(Function(v, j) "<c r=""" & ChrW(65 + j) & (i + 1) & """ t=""inlineStr""><is><t>" & v & "</t></is></c>")) & "</row>")) &
                        "</sheetData></worksheet>")
            End Using
        End Using
        _host.Open(book)

        Dim session = _host.Application.Session
        _account = session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000").Items.Add("IPM.Post.Account")
        _account.Subject = _name
        For Each p In {"AccountID=A-1", "Account Name=Acme Corp", "Account Manager=Bob Seller", "Team=East"}
            _account.UserProperties.Add(p.Split("="c)(0), Outlook.OlUserPropertyType.olText).Value = p.Split("="c)(1)
        Next
        _account.Save()
        Dim template = session.GetFolderFromID("FACCDROPDOWNS000000000000000000000000000").Items.Add("IPM.Post")
        template.Subject = "Spring Offer"
        template.HTMLBody = "Hi %FIRSTNAME% of %COMPANY%. %ME%"
        template.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText).Value = "Email Blast"
        template.Save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim missed = _presses.Where(Function(p) p.HasExited AndAlso p.ExitCode = 1).Count()
        For Each p In _presses
            If Not p.HasExited Then p.Kill()
        Next
        _host.Shutdown()
        Directory.Delete(_dir, True)
        Assert.Equal(0, missed) ' a press whose button did not come on screen
    End Sub

    Private Sub Press(ParamArray buttons As String())
        For Each b In buttons
            _presses.Add(Dialogs.Press(b))
        Next
    End Sub

    Private ReadOnly Property Sheet As Excel.Worksheet
        Get
            Return CType(_excel.ActiveSheet, Excel.Worksheet)
        End Get
    End Property

    ' Excel's window in the host's: its grid of the active sheet and the list below it
    Private ReadOnly Property Book As Form
        Get
            Return CType(Control.FromHandle(New IntPtr(_excel.Hwnd)), Form)
        End Get
    End Property

    ' Link: a click on the found account puts a hyperlink to it in the active cell, the one chosen
    ' in Excel's window (after the form's debug message and the question); the window shows it
    <Fact>
    Public Sub LinkPutsAHyperlinkToTheItemInTheActiveCell()
        _host.Start()
        Dim grid = CType(Book.Controls(1), DataGridView)
        grid.CurrentCell = grid(1, 4)
        Dialogs.Answer(Dialogs.Pick(_name, gridEvent:="OnCellContentClick"))
        Press("OK", "Yes")
        _host.Click("LinkItem")
        Assert.Equal(_name, Sheet.Range("B5").Value)
        Assert.Equal("First", Sheet.Range("A1").Value)
        Assert.Equal("outlook:" & _account.EntryID, Sheet.Hyperlinks(1).Address)
        Assert.Equal(_name, grid(1, 4).Value)
        Assert.Contains("  link B5: outlook:" & CStr(_account.EntryID), CType(Book.Controls(0), ListBox).Items.Cast(Of String)())
    End Sub

    ' Add Workbook: a click on the found account tags the workbook with the record
    <Fact>
    Public Sub TagCopiesTheRecordIntoTheWorkbookProperties()
        Dialogs.Answer(Dialogs.Pick(_name, gridEvent:="OnCellContentClick"))
        Press("OK")
        _host.Start()
        _host.Click("TagWorkbook")
        Assert.Contains("  property AccountID = A-1", CType(Book.Controls(0), ListBox).Items.Cast(Of String)())
        Dim props = CType(_excel.ActiveWorkbook.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties)
        Assert.Equal("Excel", props("DocumentType").Value)
        Assert.Equal("A-1", props("AccountID").Value)
        Assert.Equal("Bob Seller", props("Account Manager").Value)
        Assert.Equal("Account Profiles\Documents", props("TargetFolder").Value)
        Assert.Equal(False, props("Posted").Value)
    End Sub

    ' Add Workbook on a workbook tagged before: the properties take the new record's values
    <Fact>
    Public Sub TagReplacesTheValuesOfAnEarlierTag()
        Dim props = CType(_excel.ActiveWorkbook.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties)
        props.Add("AccountID", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "A-0")
        Dialogs.Answer(Dialogs.Pick(_name, gridEvent:="OnCellContentClick"))
        Press("OK")
        _host.Start()
        _host.Click("TagWorkbook")
        Assert.Equal("A-1", props("AccountID").Value)
    End Sub

    ' a double-click on a found item displays it in Outlook
    <Fact>
    Public Sub DoubleClickOpensTheItem()
        Dialogs.Answer(Sub(f)
                           Dialogs.Pick(_name)(f)
                           f.Close()
                       End Sub)
        _host.Click("TagWorkbook")
        Assert.Equal(CStr(_account.EntryID), CStr(_host.Application.ActiveInspector().CurrentItem.EntryID))
        CType(_host.Application.ActiveInspector(), Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
    End Sub

    ' Email Blast: one mail per sheet row from the template, placeholders filled from the row, the
    ' signature from the user's closing (joined by Chr(11)) and name; the mails stay in the mailbox
    <Fact>
    Public Sub EmailBlastSendsOneMailPerRow()
        Dialogs.Answer(Sub(f)
                           CType(f.Controls.Find("ComboBox1", True)(0), ComboBox).SelectedItem = "Spring Offer"
                           CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()
                       End Sub)
        Press("Yes", "OK")
        _host.Click("EmailBlast")
        File.SetLastWriteTimeUtc(Path.Combine(_dir, "store.xml"), Date.UtcNow) ' read back as another program would
        Dim sent = _host.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Cast(Of Object)().ToList()
        Assert.Equal({"ann@example.com:Hi Ann of Acme Corp. Regards" & Chr(11) & "Bob Seller<br>", "tom@example.com:Hi Tom of Kay Ltd. Regards" & Chr(11) & "Bob Seller<br>"},
                     sent.Select(Function(m) CStr(m.Recipients(1).Address) & ":" & CStr(m.HTMLBody)).OrderBy(Function(x) x).ToArray())
    End Sub

    ' Import Contacts: the mapping of fields to sheet columns is kept for the import, and Excel's
    ' window takes input again
    <Fact>
    Public Sub ImportMapsFieldsToColumns()
        _host.Window.Show()
        Dialogs.Answer(Sub(f)
                           CType(f.Controls.Find("cb1", True)(0), ComboBox).SelectedIndex = 0
                           CType(f.Controls.Find("cb2", True)(0), ComboBox).SelectedIndex = 1
                           CType(f.Controls.Find("cb9", True)(0), ComboBox).SelectedIndex = 2
                           CType(f.Controls.Find("Button1", True)(0), Button).PerformClick()
                       End Sub)
        _host.Click("ImportContacts")
        Assert.Equal({1, 2, 0, 3, 5}, {CInt(Module1.a1), CInt(Module1.a2), CInt(Module1.a3), CInt(Module1.a9), CInt(Module1.columncount)})
        Assert.True(_host.Window.Enabled)
    End Sub
End Class
