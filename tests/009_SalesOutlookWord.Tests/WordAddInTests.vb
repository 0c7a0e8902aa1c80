Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

' The Word add-in as Word (OfficeHost) loads it, with a document made here and a small CRM mailbox
' (one account, one contact) searched through a small sosystemfolder.ini. The dialogs the jobs
' open are answered in turn by Answer.
Public Class WordAddInTests
    Implements IDisposable

    Private Const Key As String = "SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook"
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "t009-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _host As OfficeHost.Host
    Private ReadOnly _word As Word.Application
    Private ReadOnly _account As Object
    ' the name a document is filed under, new in each test: the mailbox of the process keeps
    ' earlier tests' items
    Private ReadOnly _name As String = "Letter " & Guid.NewGuid().ToString("N").Substring(0, 6)

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_dir, "SalesOutlook"))
        Environment.SetEnvironmentVariable("APPDATA", _dir)
        File.Copy("crm-store.xml", Path.Combine(_dir, "store.xml"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(_dir, "store.xml"))
        File.WriteAllText(Path.Combine(_dir, "SalesOutlook", "sosystemfolder.ini"),
            "[Account Profiles]" & vbLf & "Display in=FIND" & vbLf & "FindDefinition=Find Accounts" & vbLf &
            "[Contacts]" & vbLf & "Display in=FIND" & vbLf & "FindDefinition=Find Contacts" & vbLf &
            "[Find Accounts]" & vbLf & "ColumnName1=Account" & vbLf & "FieldName1=&H0037001E" & vbLf &
            "ColumnName2=City" & vbLf & "FieldName2={00020329-0000-0000-C000-000000000046},AccountCity" & vbLf &
            "Folderpath=Account Profiles" & vbLf & "RestrictionClause=[Subject] >= '<<mString>>' And [Subject] < '<<UpperLimit>>'" & vbLf &
            "[Find Contacts]" & vbLf & "ColumnName1=Name" & vbLf & "FieldName1=urn:schemas:contacts:cn" & vbLf &
            "Folderpath=Account Profiles\Account Contacts" & vbLf & "RestrictionClause=[FullName] >= '<<mString>>' And [FullName] < '<<UpperLimit>>'" & vbLf)
        Dim k = Registry.CurrentUser.CreateSubKey(Key)
        k.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        k.SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        k.SetValue("SystemFolderID", "FSYSTEMFOLDER000000000000000000000000000")
        k.SetValue("OneDrivePath", "")
        k.SetValue("UserName", "Bob Seller")
        _host = New OfficeHost.Host()
        _host.Load("SalesOutlookWord.dll")
        _word = CType(_host.GetService(GetType(Word.Application)), Word.Application)

        Dim session = _host.Application.Session
        _account = session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000").Items.Add("IPM.Post.Account")
        _account.Subject = "Acme Corp"
        For Each p In {"QAccount=1001", "AccountAddress1=1 Main St", "AccountCity=Springfield", "AccountState=IL", "Accountzip=62701", "AccountCountry=USA", "AccountPhone=555-0100"}
            _account.UserProperties.Add(p.Split("="c)(0), Outlook.OlUserPropertyType.olText).Value = p.Split("="c)(1)
        Next
        _account.UserProperties.Add("Balance", Outlook.OlUserPropertyType.olCurrency).Value = 12.5
        _account.Save()
        Dim contact = session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact")
        contact.FullName = "Ann Lee"
        contact.CompanyName = "Acme Corp"
        contact.BusinessAddressStreet = "1 Main St"
        contact.BusinessAddressCity = "Springfield"
        contact.BusinessAddressState = "IL"
        contact.BusinessAddressPostalCode = "62701"
        contact.BusinessAddressCountry = "USA"
        contact.BusinessTelephoneNumber = "555-0101"
        contact.Save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim missed = _presses.Where(Function(p) p.HasExited AndAlso p.ExitCode = 1).Count()
        For Each p In _presses
            If Not p.HasExited Then p.Kill()
        Next
        _word.Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
        _host.Shutdown()
        Directory.Delete(_dir, True)
        Assert.Equal(0, missed) ' a press whose button did not come on screen
    End Sub

    ' a letter saved as a file and open in Word
    Private Function Letter() As Word.Document
        Dim doc = _word.Documents.Add()
        _word.Selection.InsertAfter("Dear customer," & vbCr)
        doc.SaveAs(Path.Combine(_dir, "Letter.docx"))
        Return doc
    End Function

    Private ReadOnly _presses As New List(Of Process)
    Private Sub Press(button As String)
        _presses.Add(Dialogs.Press(button))
    End Sub

    <Fact>
    Public Sub InsertAccountPutsTheAddressBlockAfterTheSelection()
        Dim doc = Letter()
        Dialogs.Answer(Dialogs.Pick("Acm"))
        Press("OK")
        _host.Click("Button1")
        Assert.Equal("Dear customer," & vbCr & "Acme Corp" & Chr(11) & "1 Main St" & Chr(11) & "Springfield, IL 62701" & Chr(11) & "USA" & Chr(11) & "Phone: 555-0100" & Chr(11) & "Account Number: 1001", doc.Content.Text)
    End Sub

    <Fact>
    Public Sub InsertContactPutsTheContactBlockAfterTheSelection()
        Dim doc = Letter()
        Dialogs.Answer(Dialogs.Pick("Ann"))
        Press("OK")
        _host.Click("Button2")
        Assert.Equal("Dear customer," & vbCr & "Ann Lee" & Chr(11) & "Acme Corp" & Chr(11) & "1 Main St" & Chr(11) & "Springfield, IL 62701" & Chr(11) & "USA" & Chr(11) & "Phone: 555-0101" & Chr(11) & "Account Number: None", doc.Content.Text)
    End Sub

    ' a name with an apostrophe is found as typed
    <Fact>
    Public Sub InsertAccountFindsANameWithAnApostrophe()
        Dim other = _host.Application.Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000").Items.Add("IPM.Post.Account")
        other.Subject = "O'Neil Ltd"
        For Each p In {"QAccount=1002", "AccountAddress1=2 Main St", "AccountCity=Springfield", "AccountState=IL", "Accountzip=62701", "AccountCountry=USA", "AccountPhone=555-0102"}
            other.UserProperties.Add(p.Split("="c)(0), Outlook.OlUserPropertyType.olText).Value = p.Split("="c)(1)
        Next
        other.Save()
        Dim doc = Letter()
        Dialogs.Answer(Dialogs.Pick("O'Ne"))
        Press("OK")
        _host.Click("Button1")
        Assert.StartsWith("Dear customer," & vbCr & "O'Neil Ltd" & Chr(11) & "2 Main St", doc.Content.Text)
    End Sub

    ' Link: the document's custom properties become the picked account's user properties (by
    ' type), Posted = False and DocumentType = Word; what was there before goes.
    <Fact>
    Public Sub LinkCopiesTheRecordIntoTheDocumentProperties()
        Dim doc = Letter()
        doc.CustomDocumentProperties.Add("Old", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "x")
        Dialogs.Answer(Dialogs.Pick("Acm", "Account Profiles"))
        Press("OK")
        _host.Click("QuickInfo")
        Dim props = CType(doc.CustomDocumentProperties, Microsoft.Office.Core.DocumentProperties).Cast(Of Microsoft.Office.Core.DocumentProperty)().ToDictionary(Function(p) p.Name, Function(p) p.Value)
        Assert.False(props.ContainsKey("Old"))
        Assert.Equal("Springfield", props("AccountCity"))
        Assert.Equal(12.5, props("Balance"))
        Assert.Equal(False, props("Posted"))
        Assert.Equal("Word", props("DocumentType"))
    End Sub

    ' Closing a linked document not yet posted: Word saves it, the add-in asks, takes a name and
    ' files it as a Word document item in Account Profiles\Documents with the file attached once
    ' and the document's properties as fields; the file stays, marked Posted.
    <Fact>
    Public Sub ClosingPostsTheDocumentToTheDocumentsFolder()
        Dim doc = Letter()
        doc.CustomDocumentProperties.Add("Posted", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, False)
        doc.CustomDocumentProperties.Add("Account Name", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "Acme Corp")
        doc.Save()
        CloseLinked(doc, _name)
        Dim items = _host.Application.Session.GetFolderFromID("FACCDOCUMENTS000000000000000000000000000").Items.Cast(Of Object)().Where(Function(i) i.Subject = _name).ToList()
        Assert.Single(items)
        Assert.Equal("IPM.Document.WordDocument.8", items(0).MessageClass)
        Assert.Equal(1, items(0).Attachments.Count)
        Assert.Equal("Acme Corp", items(0).UserProperties("Account Name").Value)
        Assert.Equal("Bob Seller", items(0).UserProperties("Author").Value)
        Dim posted = _word.Documents.Open(Path.Combine(_dir, "Letter.docx"))
        Assert.Equal(True, posted.CustomDocumentProperties("Posted").Value)
    End Sub

    ' a linked letter not yet posted, closed: the add-in's question answered Yes, its name dialog
    ' given the name
    Private Sub CloseLinked(doc As Word.Document, name As String)
        Press("Yes")
        Dialogs.Answer(Sub(f)
                           f.Controls.Find("Text1", True)(0).Text = name
                           CType(f.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                       End Sub)
        doc.Close(Word.WdSaveOptions.wdSaveChanges)
    End Sub

    ' TargetFolder ATTACH: the document, saved under the name given, is attached to the item open
    ' in Outlook's window (OfficeHost --item), which saves it
    <Fact>
    Public Sub ClosingAttachesTheDocumentToTheOpenItem()
        Dim note = _host.Application.Session.GetFolderFromID("FACCNOTES0000000000000000000000000000000").Items.Add("IPM.Post")
        note.Subject = "Call with Acme"
        note.Save()
        _host.OpenItem(note.EntryID)
        Dim doc = Letter()
        doc.CustomDocumentProperties.Add("Posted", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, False)
        doc.CustomDocumentProperties.Add("TargetFolder", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "ATTACH")
        doc.Save()
        CloseLinked(doc, _name)
        Assert.Equal(1, note.Attachments.Count)
        Assert.True(File.Exists(Path.Combine(_dir, _name & ".doc")))
        CType(Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "Call with Acme - IPM.Post").Controls("Save"), Button).PerformClick()
        Assert.True(note.Saved)
        CType(note.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
    End Sub

    ' TargetFolder a folder path: the document is filed there, not in Documents
    <Fact>
    Public Sub ClosingFilesTheDocumentInItsTargetFolder()
        Dim doc = Letter()
        doc.CustomDocumentProperties.Add("Posted", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, False)
        doc.CustomDocumentProperties.Add("TargetFolder", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "Account Profiles\Opportunities")
        doc.Save()
        CloseLinked(doc, _name)
        Assert.Single(_host.Application.Session.GetFolderFromID("FACCOPPORTUNITIES00000000000000000000000").Items.Cast(Of Object)().Where(Function(i) i.Subject = _name))
    End Sub

    ' with OneDrivePath set: the document is saved again under <OneDrivePath>\<account>\Documents
    ' and filed as a post document whose OneDrivePath field is that path below the root
    <Fact>
    Public Sub ClosingFilesTheDocumentInTheAccountsOneDriveFolder()
        Registry.CurrentUser.CreateSubKey(Key).SetValue("OneDrivePath", Path.Combine(_dir, "OneDrive"))
        Dim doc = Letter()
        doc.CustomDocumentProperties.Add("Posted", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, False)
        doc.CustomDocumentProperties.Add("Account Name", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "Acme Corp")
        doc.Save()
        CloseLinked(doc, _name)
        Assert.True(File.Exists(Path.Combine(_dir, "OneDrive", "Acme Corp", "Documents", _name & ".docx")))
        Dim item = _host.Application.Session.GetFolderFromID("FACCDOCUMENTS000000000000000000000000000").Items.Cast(Of Object)().Single(Function(i) i.Subject = _name)
        Assert.Equal("IPM.Post.Document", item.MessageClass)
        Assert.Equal("\Acme Corp\Documents\" & _name & ".docx", item.UserProperties("OneDrivePath").Value)
    End Sub

    ' Search: Esc stops a search, and the next search runs to the end again
    <Fact>
    Public Sub SearchAfterEscapeListsEveryMatch()
        Dim other = _host.Application.Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000").Items.Add("IPM.Post.Account")
        other.Subject = "Acme Two"
        other.Save()
        Letter()
        Dim rows = 0
        Press("OK")
        Dialogs.Answer(Sub(f)
                           GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyPressEventArgs(Chr(27))})
                           f.Controls.Find("SearchString", True)(0).Text = "Acm"
                           CType(f.Controls.Find("SearchButton", True)(0), Button).PerformClick()
                           rows = CType(f.Controls.Find("lstItem", True)(0), DataGridView).Rows.Count
                           f.Close()
                       End Sub)
        _host.Click("QuickInfo")
        Assert.True(rows >= 2, rows & " rows")
    End Sub
End Class
