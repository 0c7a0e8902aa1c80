Imports System.IO
Imports System.Xml.Linq
Imports Xunit

' The jobs of JalviLinUtility.exe, each run as the add-ins start it (its own process, as it ends
' with End), on a small CRM mailbox made for the test, with its own HOME (so its own Mono registry)
' and APPDATA.
Public Class JalviLinUtilityTests
    Implements IDisposable
    Private Shared ReadOnly Exe As String = Path.Combine(AppContext.BaseDirectory, "JalviLinUtility.exe")
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t010-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Reg As New Dictionary(Of String, Dictionary(Of String, String))

    Private Const AP As String = "FACCOUNTPROFILES000000000000000000000000"
    Private Const StoreID As String = "CRMSTORE0000000000000000000000000001"

    ' the test process holds the X display, so that Xvfb does not reset between the programs started
    Shared Sub New()
        Dim size = SystemInformation.PrimaryMonitorSize
    End Sub

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "appdata", "SalesOutlook"))
        SetReg("jalvilin", "AccountProfileFolderID", AP)
        SetReg("jalvilin", "JalviLinStoreID", StoreID)
        SetReg("jalvilin", "UserName", "Bob")
        SetReg("salesoutlook", "AccountProfileFolderID", AP)
        SetReg("salesoutlook", "SalesOutlookStoreID", StoreID)
        SetReg("salesoutlook", "UserName", "Bob")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' a value under HKCU\SOFTWARE\Microsoft\Office\9.0\Outlook\Options\<key>, in the file where
    ' Mono keeps it for the program's HOME
    Private Sub SetReg(key As String, name As String, value As String)
        If Not Reg.ContainsKey(key) Then Reg(key) = New Dictionary(Of String, String)
        Reg(key)(name) = value
        Dim d = Path.Combine(Dir, ".mono", "registry", "CurrentUser", "software", "microsoft", "office", "9.0", "outlook", "options", key)
        Directory.CreateDirectory(d)
        Dim x = New XElement("values", Reg(key).Select(Function(kv) New XElement("value", New XAttribute("name", kv.Key), New XAttribute("type", "string"), kv.Value)))
        x.Save(Path.Combine(d, "values.xml"))
    End Sub

    Private Function GetReg(key As String, name As String) As String
        Dim f = Path.Combine(Dir, ".mono", "registry", "CurrentUser", "software", "microsoft", "office", "9.0", "outlook", "options", key, "values.xml")
        Return XDocument.Load(f).Root.Elements("value").Where(Function(v) CStr(v.Attribute("name")) = name).Select(Function(v) v.Value).FirstOrDefault()
    End Function

    ' an item as the Outlook stand-in stores it: "Name=value" fields, "u:Name=value" user properties
    Private Shared Function Item(kind As String, id As String, cls As String, ParamArray fields() As String) As XElement
        Dim x = New XElement("item", New XAttribute("kind", kind),
                             New XElement("p", New XAttribute("n", "EntryID"), New XAttribute("t", "String"), id),
                             New XElement("p", New XAttribute("n", "MessageClass"), New XAttribute("t", "String"), cls))
        For Each f In fields
            Dim i = f.IndexOf("="c)
            Dim name = f.Substring(0, i), value = f.Substring(i + 1)
            If name.StartsWith("u:") Then
                x.Add(New XElement("u", New XAttribute("n", name.Substring(2)), New XAttribute("t", 1), value))
            ElseIf name.StartsWith("d:") Then
                x.Add(New XElement("p", New XAttribute("n", name.Substring(2)), New XAttribute("t", "DateTime"), value))
            ElseIf name.StartsWith("b:") Then
                x.Add(New XElement("p", New XAttribute("n", name.Substring(2)), New XAttribute("t", "Boolean"), value))
            Else
                x.Add(New XElement("p", New XAttribute("n", name), New XAttribute("t", "String"), value))
            End If
        Next
        Return x
    End Function

    ' the starter CRM mailbox with these items in these folders (by folder name)
    Private Sub Mailbox(ParamArray items() As (Folder As String, Item As XElement))
        Dim doc = XDocument.Load(Path.Combine(AppContext.BaseDirectory, "crm-store.xml"))
        doc.Root.Add(New XElement("folder", New XAttribute("id", "FINBOX"), New XAttribute("name", "Inbox"), New XAttribute("class", "IPF.Note"), New XAttribute("default", 6)),
                     New XElement("folder", New XAttribute("id", "FSENTITEMS"), New XAttribute("name", "Sent Items"), New XAttribute("class", "IPF.Note"), New XAttribute("default", 5)))
        For Each it In items
            Folder(doc, it.Folder).AddFirst(it.Item)
        Next
        doc.Save(Path.Combine(Dir, "store.xml"))
    End Sub

    Private Shared Function Folder(doc As XDocument, name As String) As XElement
        Return doc.Descendants("folder").First(Function(f) CStr(f.Attribute("name")) = name)
    End Function

    Private Function Store() As XDocument
        Return XDocument.Load(Path.Combine(Dir, "store.xml"))
    End Function

    Private Shared Function Find(doc As XDocument, id As String) As XElement
        Return doc.Descendants("item").FirstOrDefault(Function(i) i.Elements("p").Any(Function(p) CStr(p.Attribute("n")) = "EntryID" AndAlso p.Value = id))
    End Function

    ' the item of this EntryID where it is in this folder, else Nothing
    Private Shared Function Find(doc As XDocument, folderName As String, id As String) As XElement
        Return Folder(doc, folderName).Elements("item").FirstOrDefault(Function(i) i.Elements("p").Any(Function(p) CStr(p.Attribute("n")) = "EntryID" AndAlso p.Value = id))
    End Function

    Private Shared Function Field(item As XElement, name As String) As String
        Return item.Elements().Where(Function(e) (e.Name = "u" OrElse e.Name = "p") AndAlso CStr(e.Attribute("n")) = name).Select(Function(e) e.Value).FirstOrDefault()
    End Function

    ' runs the program with this command line; where a window of this title comes up, presses
    ' these keys in it, then does what is left to do meanwhile; gives the exit code (-1: still
    ' running after the wait, then killed)
    Private Function Run(command As String, Optional window As String = Nothing, Optional keys As String = "Return", Optional meanwhile As Action = Nothing) As Integer
        Dim start As New ProcessStartInfo("mono", """" & Exe & """ " & command) With {.UseShellExecute = False, .WorkingDirectory = Dir}
        start.EnvironmentVariables("HOME") = Dir
        start.EnvironmentVariables("APPDATA") = Path.Combine(Dir, "appdata")
        start.EnvironmentVariables("OUTLOOK_STORE") = Path.Combine(Dir, "store.xml")
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(start)
            If window IsNot Nothing Then Assert.True(Press(window, keys), "no window " & window)
            meanwhile?.Invoke()
            If Not p.WaitForExit(30000) Then
                p.Kill()
                Return -1
            End If
            Return p.ExitCode
        End Using
    End Function

    ' waits for a window of this title (a regular expression) and presses keys in it
    Private Shared Function Press(window As String, keys As String) As Boolean
        Using xdo = Process.Start(New ProcessStartInfo("bash", "-c ""w=" & Dialogs.FindScript(window, 20) & "; [ -n \""$w\"" ] && sleep 0.5 && xdotool key --window $w " & keys & """") With {.UseShellExecute = False})
            xdo.WaitForExit(30000)
            Return xdo.ExitCode = 0
        End Using
    End Function

    Private Shared ReadOnly Account1 As XElement = Item("PostItem", "ACCT1", "IPM.Post.Account", "Subject=Acme", "u:AccountID=A1", "u:Account Name=Acme Inc", "u:Account Manager=Jane", "u:Team=East", "u:Alignment=Key", "u:Account LocationID=", "u:Account Parent=")
    Private Shared ReadOnly Account2 As XElement = Item("PostItem", "ACCT2", "IPM.Post.Account", "Subject=Acme Dup", "u:AccountID=A2", "u:Account Name=Acme Dup", "u:Account Manager=Old", "u:Team=Old", "u:Account LocationID=", "u:Account Parent=")
    Private Shared ReadOnly Contact2 As XElement = Item("ContactItem", "CONT2", "IPM.Contact", "FullName=Tom Smith", "Email1Address=tom@acme.com", "u:AccountID=A2", "u:ContactID=C2", "u:Account Name=Acme Dup", "u:Account Manager=Old", "u:Team=Old", "u:Alignment=Old")
    Private Shared ReadOnly Note2 As XElement = Item("PostItem", "NOTE2", "IPM.Post.Note", "Subject=Called", "u:AccountID=A2", "u:Account Name=Acme Dup", "u:Account Manager=Old", "u:Team=Old", "u:Alignment=Old")

    <Fact>
    Public Sub NoCommandShowsTheUsageAndEnds()
        Mailbox()
        Assert.Equal(0, Run("", "^JalviLinUtility$"))
    End Sub

    <Fact>
    Public Sub CrystalShowsTheReportInTheViewer()
        Mailbox()
        Dim rpt = Path.Combine(Dir, "Sales.rpt")
        File.WriteAllText(rpt, "report")
        Dim start As New ProcessStartInfo("mono", """" & Exe & """ Crystal;" & rpt & ";Sales;server;A1;A1;C1;O1;Q1;Notes;IPM.Post") With {.UseShellExecute = False}
        start.EnvironmentVariables("HOME") = Dir
        start.EnvironmentVariables("OUTLOOK_STORE") = Path.Combine(Dir, "store.xml")
        Using program = Process.Start(start)
            Try
                Assert.True(Press("^Report: " & rpt & "$", "shift"))
                Assert.False(program.HasExited)
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
        ' with fewer than the 11 fields the job does nothing and the program ends
        Assert.Equal(0, Run("Crystal;" & rpt & ";Sales"))
    End Sub

    <Fact>
    Public Sub UpdateCopiesTheAccountFieldsToItsItems()
        Mailbox(("Account Profiles", Account1), ("Account Contacts", Item("ContactItem", "CONT1", "IPM.Contact", "FullName=Ann Lee", "u:AccountID=A1", "u:Account Name=Old", "u:Account Manager=Old", "u:Team=Old", "u:Alignment=Old")),
                ("Notes", Item("PostItem", "NOTE1", "IPM.Post.Note", "Subject=Called", "u:AccountID=A1", "u:Team=Old")),
                ("Opportunities", Item("PostItem", "OPP1", "IPM.Post.Opp", "Subject=Deal", "u:AccountID=A9", "u:Team=Other")))
        ' as 008 starts it; "Notes" is the folder to leave alone
        Assert.Equal(0, Run("""Update;ACCT1;AccountID;A1;Notes;Account Manager,Team,Alignment,Account Name"""))
        Dim doc = Store()
        Dim contact = Find(doc, "CONT1")
        Assert.Equal("Jane", Field(contact, "Account Manager"))
        Assert.Equal("East", Field(contact, "Team"))
        Assert.Equal("Key", Field(contact, "Alignment"))
        Assert.Equal("Acme Inc", Field(contact, "Account Name"))
        Assert.Equal("Acme Inc", Field(contact, "CompanyName"))
        Assert.Equal("Old", Field(Find(doc, "NOTE1"), "Team"))
        Assert.Equal("Other", Field(Find(doc, "OPP1"), "Team"))
    End Sub
    <Fact>
    Public Sub MergeMovesTheDuplicateAccountsItemsToTheKeptOne()
        Mailbox(("Account Profiles", Account1), ("Account Profiles", Account2), ("Account Contacts", Contact2), ("Notes", Note2))
        Assert.Equal(0, Run("Merge;ACCT1;AccountID;A1;A2", "^JalviLin$"))
        Dim doc = Store()
        Assert.NotNull(Find(doc, "Deleted Items", "ACCT2"))
        For Each id In {"CONT2", "NOTE2"}
            Dim it = Find(doc, id)
            Assert.Equal("A1", Field(it, "AccountID"))
            Assert.Equal("Acme Inc", Field(it, "Account Name"))
            Assert.Equal("Jane", Field(it, "Account Manager"))
            Assert.Equal("East", Field(it, "Team"))
        Next
        ' the same account twice: the program says so and changes nothing
        Assert.Equal(0, Run("Merge;ACCT1;AccountID;A1;A1", "^JalviLin$"))
        Assert.NotNull(Find(Store(), "Account Profiles", "ACCT1"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheAccountAndItsItemsOnceConfirmed()
        Dim branch = Item("PostItem", "ACCT3", "IPM.Post.Account", "Subject=Acme West", "u:AccountID=A3", "u:Account LocationID=A2", "u:Account Parent=Acme Dup")
        Mailbox(("Account Profiles", Account1), ("Account Profiles", Account2), ("Account Profiles", branch), ("Account Contacts", Contact2), ("Notes", Note2))
        ' answered No: nothing changes
        Assert.Equal(0, Run("Delete;ACCT2;x;A2", "^JalviLinUtility$", "Tab Return"))
        Assert.NotNull(Find(Store(), "Account Profiles", "ACCT2"))
        Assert.Equal(0, Run("Delete;ACCT2;x;A2", "^JalviLinUtility$"))
        Dim doc = Store()
        For Each id In {"ACCT2", "CONT2", "NOTE2"}
            Assert.NotNull(Find(doc, "Deleted Items", id))
        Next
        Assert.NotNull(Find(doc, "Account Profiles", "ACCT1"))
        Assert.Equal("", Field(Find(doc, "ACCT3"), "Account LocationID"))
        Assert.Equal("", Field(Find(doc, "ACCT3"), "Account Parent"))
    End Sub

    <Fact>
    Public Sub ExcelReportSaysItIsDeprecated()
        Mailbox()
        Assert.Equal(0, Run("ExcelReport;SELECT * FROM Accounts", "^JalviLin$"))
    End Sub

    ' with Outlook running (the host, here in this test's process) the notes show there and stay
    <Fact>
    Public Sub AlertsDisplaysTheContactsStickyNotes()
        Mailbox(("Sticky Notes", Item("NoteItem", "ALERT1", "IPM.StickyNote", "Subject=Call Tom back", "u:ContactID=C2", "u:AccountID=A2")),
                ("Sticky Notes", Item("NoteItem", "ALERT2", "IPM.StickyNote", "Subject=Other contact", "u:ContactID=C9", "u:AccountID=A2")))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "store.xml"))
        Dim host As New OfficeHost.Host()
        host.Start()
        Assert.Equal(0, Run("Alerts;x;ContactID;C2"))
        Dim until = Date.Now.AddSeconds(10)
        While host.Application.Inspectors.Count = 0 AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Dim shown = host.Application.Inspectors.Cast(Of Microsoft.Office.Interop.Outlook._Inspector)().ToList()
        Assert.Equal({"Call Tom back - IPM.StickyNote"}, shown.Select(Function(i) i.Caption))
        shown.ForEach(Sub(i) i.Close(Microsoft.Office.Interop.Outlook.OlInspectorClose.olDiscard))
        host.Shutdown()
    End Sub

    <Fact>
    Public Sub AddAlertsAddsAStickyNoteForTheContact()
        Mailbox()
        Assert.Equal(0, Run("""AddAlerts;A1;Acme Inc;Jane;East;Key;C1;Ann Lee"""))
        Dim alert = Folder(Store(), "Sticky Notes").Elements("item").Single()
        Assert.Equal("IPM.StickyNote", Field(alert, "MessageClass"))
        Assert.Equal("A1", Field(alert, "AccountID"))
        Assert.Equal("Acme Inc", Field(alert, "Account Name"))
        Assert.Equal("Jane", Field(alert, "Account Manager"))
        Assert.Equal("East", Field(alert, "Team"))
        Assert.Equal("Key", Field(alert, "Alignment"))
        Assert.Equal("C1", Field(alert, "ContactID"))
        Assert.Equal("Ann Lee", Field(alert, "Contact Name"))
    End Sub

    ' Outlook (the host, a process of its own) ends while the report is shown: the program ends too
    <Fact>
    Public Sub EndsWhenOutlookQuits()
        Mailbox()
        Dim rpt = Path.Combine(Dir, "Sales.rpt")
        File.WriteAllText(rpt, "report")
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppContext.BaseDirectory, "Outlook.exe") & """") With {.UseShellExecute = False}
        start.EnvironmentVariables("OUTLOOK_STORE") = Path.Combine(Dir, "store.xml")
        Using host = Process.Start(start)
            ' once up, the host keeps its process id beside the store
            Dim until = Date.Now.AddSeconds(30)
            While Not File.Exists(Path.Combine(Dir, "store.xml.outlook")) AndAlso Date.Now < until
                Threading.Thread.Sleep(100)
            End While
            Assert.Equal(0, Run("Crystal;" & rpt & ";Sales;server;A1;A1;C1;O1;Q1;Notes;IPM.Post", "^Report: " & rpt & "$", "shift", AddressOf host.Kill))
        End Using
    End Sub
    ' a read mail received at this time from this sender
    Private Shared Function Mail(id As String, from As String, received As Date, subject As String, ParamArray more() As String) As XElement
        Dim x = Item("MailItem", id, "IPM.Note", {"Subject=" & subject, "SenderEmailAddress=" & from, "SenderEmailType=SMTP", "SenderName=" & from,
                     "d:ReceivedTime=" & received.ToString("o"), "d:SentOn=" & received.ToString("o"), "b:UnRead=False", "HTMLBody=<p>" & subject & "</p>"}.Concat(more).ToArray())
        x.Add(New XElement("r", New XAttribute("n", "Bob"), New XAttribute("a", "bob@jalvilin.com"), New XAttribute("t", 1)))
        Return x
    End Function

    Private Shared ReadOnly Tom As XElement = Item("ContactItem", "CONT1", "IPM.Contact", "FullName=Tom Smith", "CompanyName=Acme Inc", "Email1Address=tom@acme.com",
                                                  "u:AccountID=A1", "u:ContactID=C1", "u:Account Manager=Jane", "u:Team=East", "u:Alignment=Key")

    <Fact>
    Public Sub AutoCreateNoteFilesTheMailAsANoteOfItsSendersContact()
        Mailbox(("Account Contacts", Tom), ("Inbox", Mail("MAIL1", "tom@acme.com", Date.Now, "Pricing")))
        Assert.Equal(0, Run("AutoCreateNote;MAIL1"))
        Dim doc = Store()
        Dim note = Folder(doc, "Email").Elements("item").Single()
        Assert.Equal("IPM.Post.Note", Field(note, "MessageClass"))
        Assert.Equal("Pricing", Field(note, "Subject"))
        Assert.Equal("MAIL1", Field(note, "NoteID"))
        Assert.Equal("Email (Received)", Field(note, "Type"))
        Assert.Equal("A1", Field(note, "AccountID"))
        Assert.Equal("C1", Field(note, "ContactID"))
        Assert.Equal("Acme Inc", Field(note, "Account Name"))
        Assert.Equal("Tom Smith", Field(note, "Contact Name"))
        Assert.Single(note.Elements("a"))
        Dim filed = Find(doc, "Inbox", "MAIL1")
        Assert.Equal("SO Auto Filed", Field(filed, "BillingInformation"))
        ' filed once: a second run finds its note and adds none
        Assert.Equal(0, Run("AutoCreateNote;MAIL1"))
        Assert.Single(Folder(Store(), "Email").Elements("item"))
    End Sub

    ' with a OneDrive folder the mail is saved there under the account's name; a contact marked Do
    ' Not Autofile and a private mail are not filed
    <Fact>
    Public Sub AutoCreateNoteSavesToOneDriveAndHonoursDoNotAutofileAndSensitivity()
        SetReg("salesoutlook", "OneDrivePath", Path.Combine(Dir, "OneDrive"))
        Dim ann = Item("ContactItem", "CONT3", "IPM.Contact", "FullName=Ann Lee", "CompanyName=Acme Inc", "Email1Address=ann@acme.com", "u:AccountID=A1", "u:ContactID=C3")
        ann.Add(New XElement("u", New XAttribute("n", "Do Not Autofile"), New XAttribute("t", 6), "True"))
        Mailbox(("Account Contacts", Tom), ("Account Contacts", ann),
                ("Inbox", Mail("MAIL1", "tom@acme.com", Date.Now, "Pricing")),
                ("Inbox", Mail("MAIL2", "ann@acme.com", Date.Now, "Hi")),
                ("Inbox", Mail("MAIL3", "tom@acme.com", Date.Now, "Personal", "Sensitivity=2")))
        For Each id In {"MAIL1", "MAIL2", "MAIL3"}
            Assert.Equal(0, Run("AutoCreateNote;" & id))
        Next
        Dim doc = Store()
        Dim note = Folder(doc, "Email").Elements("item").Single()
        Assert.Equal("MAIL1", Field(note, "NoteID"))
        Assert.Empty(note.Elements("a"))
        Dim saved = Field(note, "OneDriveAttachment")
        Assert.StartsWith("\Acme Inc\Acme Inc-Received-Tom Smith-Pricing-Bob-", saved)
        Assert.True(File.Exists(Path.Combine(Dir, "OneDrive", saved.Replace("\", "/").TrimStart("/"c))))
        Assert.Null(Field(Find(doc, "Inbox", "MAIL2"), "BillingInformation"))
        Assert.Null(Field(Find(doc, "Inbox", "MAIL3"), "BillingInformation"))
    End Sub

    ' a contact with a private folder has the mail filed there, not in Email
    <Fact>
    Public Sub AutoCreateNoteFilesIntoTheContactsPrivateFolder()
        Dim ann = Item("ContactItem", "CONT3", "IPM.Contact", "FullName=Ann Lee", "CompanyName=Acme Inc", "Email1Address=ann@acme.com", "u:AccountID=A1", "u:ContactID=C3",
                       "u:PrivateEntryID=FACCNOTES0000000000000000000000000000000", "u:PrivateStoreID=" & StoreID)
        ann.Add(New XElement("u", New XAttribute("n", "Private Folder"), New XAttribute("t", 6), "True"))
        Mailbox(("Account Contacts", ann), ("Inbox", Mail("MAIL1", "ann@acme.com", Date.Now, "Pricing")))
        Assert.Equal(0, Run("AutoCreateNote;MAIL1"))
        Dim doc = Store()
        Assert.Empty(Folder(doc, "Email").Elements("item"))
        Assert.Equal("C3", Field(Folder(doc, "Notes").Elements("item").Single(), "ContactID"))
    End Sub

    ' a private folder of one sender (recipient) is not used for the next sender's mail (recipient's note)
    <Fact>
    Public Sub FileInboxFilesTheNextSendersMailInEmailAfterAPrivateFolder()
        SetReg("salesoutlook", "FileInboxRunDate", Date.Now.AddDays(-1).ToString())
        SetReg("salesoutlook", "FileSentRunDate", Date.Now.AddDays(-1).ToString())
        Dim ann = Item("ContactItem", "CONT3", "IPM.Contact", "FullName=Ann Lee", "CompanyName=Acme Inc", "Email1Address=ann@acme.com", "u:AccountID=A1", "u:ContactID=C3",
                       "u:PrivateEntryID=FACCNOTES0000000000000000000000000000000", "u:PrivateStoreID=" & StoreID)
        ann.Add(New XElement("u", New XAttribute("n", "Private Folder"), New XAttribute("t", 6), "True"))
        Dim sent = Item("MailItem", "SENT1", "IPM.Note", "Subject=Quote", "SenderEmailAddress=bob@jalvilin.com", "SenderEmailType=SMTP", "SenderName=Bob",
                        "d:ReceivedTime=" & Date.Now.ToString("o"), "d:SentOn=" & Date.Now.ToString("o"), "HTMLBody=<p>Quote</p>")
        sent.Add(New XElement("r", New XAttribute("n", "Ann Lee"), New XAttribute("a", "ann@acme.com"), New XAttribute("t", 1)),
                 New XElement("r", New XAttribute("n", "Tom Smith"), New XAttribute("a", "tom@acme.com"), New XAttribute("t", 1)))
        Mailbox(("Account Contacts", Tom), ("Account Contacts", ann),
                ("Inbox", Mail("MAIL2", "ann@acme.com", Date.Now, "Hello")),
                ("Inbox", Mail("MAIL1", "tom@acme.com", Date.Now, "Pricing")), ("Sent Items", sent))
        Assert.Equal(0, Run("FileInbox"))
        Dim doc = Store()
        Assert.Equal({"C3", "C3"}, Folder(doc, "Notes").Elements("item").Select(Function(n) Field(n, "ContactID")))
        Assert.Equal({"C1", "C1"}, Folder(doc, "Email").Elements("item").Select(Function(n) Field(n, "ContactID")))
    End Sub

    ' FileInbox files the read Inbox mail, then the Sent Items, received since the day of the last
    ' run, of senders (recipients) found among the account contacts or else the leads
    <Fact>
    Public Sub FileInboxFilesTheInboxAndSentItemsSinceTheLastRun()
        SetReg("salesoutlook", "FileInboxRunDate", Date.Now.AddDays(-1).ToString())
        SetReg("salesoutlook", "FileSentRunDate", Date.Now.AddDays(-1).ToString())
        SetReg("salesoutlook", "SaveExchangeEmail", "1")
        Dim lead = Item("ContactItem", "LEAD1", "IPM.Contact", "FullName=Lou Lead", "Email1Address=lou@lead.com", "u:ContactID=L1")
        Dim sent = Item("MailItem", "SENT1", "IPM.Note", "Subject=Quote", "SenderEmailAddress=bob@jalvilin.com", "SenderEmailType=SMTP", "SenderName=Bob",
                        "d:ReceivedTime=" & Date.Now.ToString("o"), "d:SentOn=" & Date.Now.ToString("o"), "HTMLBody=<p>Quote</p>")
        sent.Add(New XElement("r", New XAttribute("n", "Tom Smith"), New XAttribute("a", "tom@acme.com"), New XAttribute("t", 1)))
        Mailbox(("Account Contacts", Tom), ("Leads", lead),
                ("Inbox", Mail("MAIL1", "tom@acme.com", Date.Now, "Pricing")),
                ("Inbox", Mail("MAIL2", "lou@lead.com", Date.Now, "Hello")),
                ("Inbox", Mail("MAIL3", "tom@acme.com", Date.Now.AddDays(-3), "Old news")),
                ("Inbox", Mail("MAIL4", "nobody@else.com", Date.Now, "Spam")),
                ("Inbox", Mail("MAIL5", "tom@acme.com", Date.Now, "Unread", "b:UnRead=True")),
                ("Sent Items", sent))
        Assert.Equal(0, Run("FileInbox"))
        Dim doc = Store()
        Dim notes = Folder(doc, "Email").Elements("item").ToDictionary(Function(n) Field(n, "NoteID"))
        Assert.Equal({"MAIL1", "MAIL2", "SENT1"}, notes.Keys.OrderBy(Function(k) k))
        Assert.Equal("Email (Received)(STARTUP)", Field(notes("MAIL1"), "Type"))
        Assert.Equal("A1", Field(notes("MAIL1"), "AccountID"))
        Assert.Equal("L1", Field(notes("MAIL2"), "ContactID"))
        Assert.Equal("Email (Sent)(STARTUP)", Field(notes("SENT1"), "Type"))
        Assert.Equal("C1", Field(notes("SENT1"), "ContactID"))
        Assert.Equal("SO Auto Filed (STARTUP)", Field(Find(doc, "Inbox", "MAIL1"), "BillingInformation"))
        Assert.Equal("SO Auto Filed (SENT STARTUP)", Field(Find(doc, "Sent Items", "SENT1"), "BillingInformation"))
        Assert.Null(Field(Find(doc, "Inbox", "MAIL3"), "BillingInformation"))
        Assert.Equal(Date.Today, CDate(GetReg("salesoutlook", "FileInboxRunDate")).Date)
        Assert.Equal(Date.Today, CDate(GetReg("salesoutlook", "FileSentRunDate")).Date)
        Assert.Contains("Contact NOT Found: nobody@else.com", File.ReadAllText(Path.Combine(Dir, "appdata", "SalesOutlook", "FileInboxItems.log")))
    End Sub

    ' a sent mail to two known contacts: each one's note has that mail attached
    <Fact>
    Public Sub FileInboxAttachesTheSentMailToEachRecipientsNote()
        SetReg("salesoutlook", "FileInboxRunDate", Date.Now.AddDays(-1).ToString())
        SetReg("salesoutlook", "FileSentRunDate", Date.Now.AddDays(-1).ToString())
        SetReg("salesoutlook", "SaveExchangeEmail", "1")
        Dim ann = Item("ContactItem", "CONT3", "IPM.Contact", "FullName=Ann Lee", "Email1Address=ann@acme.com", "u:AccountID=A1", "u:ContactID=C3")
        Dim sent = Item("MailItem", "SENT1", "IPM.Note", "Subject=Quote", "SenderEmailAddress=bob@jalvilin.com", "SenderEmailType=SMTP", "SenderName=Bob",
                        "d:ReceivedTime=" & Date.Now.ToString("o"), "d:SentOn=" & Date.Now.ToString("o"), "HTMLBody=<p>Quote</p>")
        sent.Add(New XElement("r", New XAttribute("n", "Tom Smith"), New XAttribute("a", "tom@acme.com"), New XAttribute("t", 1)),
                 New XElement("r", New XAttribute("n", "Ann Lee"), New XAttribute("a", "ann@acme.com"), New XAttribute("t", 1)))
        Mailbox(("Account Contacts", Tom), ("Account Contacts", ann), ("Sent Items", sent))
        Assert.Equal(0, Run("FileInbox"))
        Dim notes = Folder(Store(), "Email").Elements("item").OrderBy(Function(n) Field(n, "ContactID")).ToList()
        Assert.Equal({"C1", "C3"}, notes.Select(Function(n) Field(n, "ContactID")))
        Assert.All(notes, Sub(n) Assert.Equal("Quote.msg", CStr(n.Element("a")?.Attribute("n"))))
    End Sub
End Class
