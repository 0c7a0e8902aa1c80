Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The jobs of the NetSuite tray program (JalviLin.exe) through its Main form as the program starts
' it, on a small CRM mailbox and a small NetSuite file made per test.
Public Class NetSuiteSyncTests
    Inherits MailboxTest

    Private Form As SalesOutlook.Main

    Public Sub New()
        Record("subsidiaries", "NetSuiteID=1", "Name=East", "Address=1 Main St")
        Record("subsidiaries", "NetSuiteID=3", "Name=West", "Address=9 Bay Rd")
        Record("employees", "NetSuiteID=2", "Name=Bob", "Email=bob@acme.test", "SubsidiaryID=3")
    End Sub

    Public Overrides Sub Dispose()
        If Form IsNot Nothing Then Form.Dispose()
        MyBase.Dispose()
    End Sub

    ' the program's start: Main loaded, with the command line given (none: the tray)
    Private Function Start(Optional commandLine As String = "") As SalesOutlook.Main
        Form = New SalesOutlook.Main()
        Form.myParam = Split(commandLine, ";")
        Form.Show()
        Return Form
    End Function

    Private Sub Run(name As String, ParamArray args As Object())
        GetType(SalesOutlook.Main).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(Form, args)
    End Sub

    ' a control (WithEvents) of the form
    Private Function Field(Of T)(name As String) As T
        Return CType(GetType(SalesOutlook.Main).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(Form), T)
    End Function

    <Fact>
    Public Sub StartsInTheTrayAndTheIconRestoresTheWindow()
        Start()
        Assert.True(Field(Of NotifyIcon)("SalesOutlookNetSuiteTaskBar").Visible)
        Assert.False(Form.ShowInTaskbar)
        ' losing the focus hides the window; the tray icon brings it back
        Run("Main_Deactivate", Nothing, EventArgs.Empty)
        Assert.False(Form.Visible)
        Run("NotifyIcon1_MouseDoubleClick", Nothing, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        Assert.True(Form.Visible)
        Assert.Equal(FormWindowState.Normal, Form.WindowState)
    End Sub

    ' a user's clicks (a control: at its middle) and typing (a text), with xdotool, while this
    ' thread runs the form's messages
    Private Sub UserInput(ParamArray steps As Object())
        Dim script As New Text.StringBuilder()
        For Each s In steps
            Dim c = TryCast(s, Control)
            Dim p = If(c Is Nothing, Nothing, c.PointToScreen(New Drawing.Point(c.Width \ 2, c.Height \ 2)))
            script.Append(If(c Is Nothing, "xdotool type '" & CStr(s) & "'", "xdotool mousemove " & p.X & " " & p.Y & " click 1") & "; sleep 0.3; ")
        Next
        Using xdotool = Process.Start("bash", "-c """ & script.ToString() & """")
            While Not xdotool.HasExited
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
        End Using
    End Sub

    ' typed into the boxes (under their prompts) and saved with the Save button
    <Fact>
    Public Sub SavesTheCredentialsAndTheUsersSubsidiary()
        Start()
        UserInput(Field(Of Control)("NSCompany"), "TSTDRV1", Field(Of Control)("NSLogin"), "bob@acme.test", Field(Of Control)("NSPassword"), "s3cret", Field(Of Control)("MetroButton1"))
        Dim key = Registry.CurrentUser.OpenSubKey("SOFTWARE\SalesOutlook\NetSuite")
        Assert.Equal("TSTDRV1", key.GetValue("NetSuiteCompanyID"))
        Assert.Equal("bob@acme.test", key.GetValue("NetSuiteUserName"))
        Assert.NotEqual("s3cret", key.GetValue("NetSuitePassword"))
        Assert.Equal("3", key.GetValue("NetSuite SubsidiaryID"))
        Assert.Equal("West", key.GetValue("NetSuite Subsidiary"))
        Assert.Equal("2", key.GetValue("NetSuiteEmployeeID"))
        ' the next start shows the password as typed
        Form.Dispose()
        Start()
        Assert.Equal("s3cret", Field(Of Control)("NSPassword").Text)
    End Sub

    <Fact>
    Public Sub PicksTheSubsidiaryFromTheGrid()
        Registry.CurrentUser.CreateSubKey("SOFTWARE\SalesOutlook\NetSuite").SetValue("NetSuite Subsidiary", "East")
        Start()
        Dim grid = Field(Of DataGridView)("ItemGrid")
        grid.Rows(1).Selected = True
        Run("ItemGrid_DoubleClick", Nothing, EventArgs.Empty)
        Assert.Equal("West", Field(Of Control)("MainOffice").Text)
        Assert.Equal("3", Field(Of Control)("NSID").Text)
    End Sub

    <Fact>
    Public Sub LinksAnAccountToTheChosenCustomer()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme")
        Record("customers", "NetSuiteID=7", "Company=Acme Corp", "Phone=555")
        Record("customers", "NetSuiteID=8", "Company=Other", "Phone=556")
        Start("Account;;A1;Acme")
        Dim grid = Field(Of DataGridView)("ItemGrid")
        Assert.Equal(1, grid.Rows.Count)
        grid.Rows(0).Selected = True
        Run("ItemGrid_DoubleClick", Nothing, EventArgs.Empty)
        Assert.Equal("7", Prop(Saved().Items.Find("[AccountID] = 'A1'"), "NSAccountID"))
    End Sub

    <Fact>
    Public Sub CreatesTheOpportunityInNetSuite()
        Record("customers", "NetSuiteID=7", "Company=Acme", "AccountManager=Bob")
        Item(Folder("Opportunities").Items, "IPM.Post.Opportunity", "OppID=O1")
        Start("Opportunity;7;O1")
        Dim opp = Rows("opportunities").Single()
        Assert.Equal("7", opp.Element("NSAccountID").Value)
        Assert.Equal(opp.Element("NSOppID").Value, Prop(Saved("Opportunities").Items.Find("[OppID] = 'O1'"), "NSOppID"))
    End Sub

    ' the 100-second timer: what has no NetSuite id yet and belongs to a linked record is
    ' uploaded once and gets its id; the rest stays as it is.
    <Fact>
    Public Sub UploadsAccountsFlaggedForSync()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme", "AccountAddress1=1 Elm St", "AccountCity=Springfield",
             "AccountState=IL", "Accountzip=62701", "AccountCountry=US", "AccountPhone=555-1234", "Account Status=Prospect", "Sync to NetSuite=1")
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A2", "Account Name=Not flagged")
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A3", "Account Name=Linked", "NSAccountID=99", "Sync to NetSuite=1")
        Start()
        Run("CheckAccounts")
        Dim customer = Rows("customers").Single()
        Assert.Equal("Acme", customer.Element("Company").Value)
        Assert.Equal("Acme<br>1 Elm St<br>Springfield IL 62701<br>US", customer.Element("Address").Value)
        Assert.Equal("East", customer.Element("Subsidiary").Value)
        Assert.Equal(customer.Element("NetSuiteID").Value, Prop(Saved().Items.Find("[AccountID] = 'A1'"), "NSAccountID"))
        Assert.Equal("", Prop(Saved().Items.Find("[AccountID] = 'A2'"), "NSAccountID"))
    End Sub

    <Fact>
    Public Sub UploadsContactsOfLinkedAccountsAndLinksTheirNotes()
        Item(Folder("Account Contacts").Items, "IPM.Contact.Account Contact", "ContactID=C1", "NSAccountID=7", ".FirstName=Ann", ".LastName=Lee",
             ".CompanyName=Acme", ".Email1Address=ann@acme.test", ".BusinessAddressCity=Springfield")
        Item(Folder("Account Contacts").Items, "IPM.Contact.Account Contact", "ContactID=C2", ".FirstName=No", ".LastName=Account")
        Item(Folder("Notes").Items, "IPM.Post.Note", "ContactID=C1")
        Start()
        Run("CheckContacts")
        Dim contact = Rows("contacts").Single()
        Assert.Equal("7", contact.Element("NSAccountID").Value)
        Assert.Equal("ann@acme.test", contact.Element("Email").Value)
        Dim id = contact.Element("NetSuiteID").Value
        Assert.Equal(id, Prop(Saved("Account Contacts").Items.Find("[ContactID] = 'C1'"), "NSContactID"))
        Assert.Equal(id, Prop(Saved("Notes").Items.Find("[ContactID] = 'C1'"), "NSContactID"))
    End Sub

    <Fact>
    Public Sub UploadsOpportunitiesOfLinkedAccounts()
        Item(Folder("Opportunities").Items, "IPM.Post.Opportunity", "OppID=O1", "NSAccountID=7", "Opportunity Name=Big deal", "Opportunity Status=Open",
             "Probability=0.5", "TotalPurchase=1200", "Expected Close Date=2027-03-01")
        Item(Folder("Opportunities").Items, "IPM.Post.Opportunity", "OppID=O2", "Opportunity Name=No account")
        Start()
        Run("CheckOpportunities")
        Dim opp = Rows("opportunities").Single()
        Assert.Equal("Big deal", opp.Element("OppName").Value)
        Assert.Equal("1200", opp.Element("TotalAmount").Value)
        Assert.Equal(opp.Element("NSOppID").Value, Prop(Saved("Opportunities").Items.Find("[OppID] = 'O1'"), "NSOppID"))
    End Sub

    ' notes of a linked contact go up as contact notes, e-mails as messages; notes of an account alone as account notes
    <Fact>
    Public Sub UploadsNotesAndEmails()
        Record("contacts", "NetSuiteID=5", "NSAccountID=7", "FirstName=Ann", "LastName=Lee")
        Item(Folder("Account Contacts").Items, "IPM.Contact.Account Contact", "ContactID=C1", "NSContactID=5", ".Email1Address=ann@acme.test")
        Item(Folder("Notes").Items, "IPM.Post.Note", ".Subject=Call", ".Body=Talked about the renewal", "NoteID=N1", "Type=Phone Call", "NSAccountID=7", "NSContactID=5")
        Item(Folder("Notes").Items, "IPM.Post.Note", ".Subject=Re: offer", "NoteID=N2", "Type=Email", "ContactID=C1", "NSAccountID=7", "NSContactID=5")
        Item(Folder("Notes").Items, "IPM.Post.Note", ".Subject=Visit", ".Body=Met the buyer", "NoteID=N3", "Type=Meeting", "NSAccountID=7", "NSOppID=12")
        ' an earlier e-mail's saved copy is not sent with this one, which has no attachment
        File.WriteAllText(Dir & "\SalesOutlook\SalesOutlook.eml", "earlier mail")
        Start()
        Run("CheckContactNotes")
        Run("CheckNotes")
        Dim notes = Rows("notes")
        Assert.Equal({"Call", "Visit"}, notes.Select(Function(n) n.Element("Subject").Value))
        Assert.Equal("5", notes(0).Element("NSContactID").Value)
        Assert.Equal("12", notes(1).Element("NSOppID").Value)
        Dim mail = Rows("messages").Single()
        Assert.Equal("ann@acme.test", mail.Element("Email").Value)
        Assert.Equal("", mail.Element("Attachment").Value)
        Assert.Equal(mail.Element("NSID").Value, Prop(Saved("Notes").Items.Find("[NoteID] = 'N2'"), "NSNoteID"))
    End Sub

    <Fact>
    Public Sub UploadsTasksAndAppointmentsOfLinkedAccounts()
        Item(App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items, "IPM.Task", ".Subject=Send quote", ".Body=Prices for 2027",
             ".StartDate=2026-12-16", ".DueDate=2026-12-18", "NSAccountID=7", "NSContactID=5")
        Item(App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items, "IPM.Task", ".Subject=Private")
        Item(App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items, "IPM.Appointment", ".Subject=Demo",
             ".Start=2026-12-17 10:00", ".End=2026-12-17 11:00", ".Location=Acme HQ", "NSAccountID=7")
        Start()
        Run("CheckTasks")
        Run("CheckAppts")
        Dim task = Rows("tasks").Single()
        Assert.Equal("Send quote", task.Element("Title").Value)
        Assert.Equal("_notStarted", task.Element("Status").Value)
        Dim appt = Rows("events").Single()
        Assert.Equal("Acme HQ", appt.Element("Location").Value)
        Dim saved = New Outlook.Application().Session
        Assert.Equal(task.Element("NetSuiteID").Value, Prop(saved.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Find("[Subject] = 'Send quote'"), "NSTaskID"))
        Assert.Equal(appt.Element("NetSuiteID").Value, Prop(saved.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Find("[Subject] = 'Demo'"), "NSApptID"))
    End Sub

    ' a transaction post of a type takes the id, date, amount and status of that customer's NetSuite transaction
    <Fact>
    Public Sub LinksTransactionPostsToNetSuiteTransactions()
        Record("transactions", "NSTXID=20", "Type=_invoice", "NSAccountID=7", "TSDate=2026-12-01T00:00:00", "TSAmount=150.5", "TSStatus=Open")
        Record("transactions", "NSTXID=21", "Type=_salesOrder", "NSAccountID=7", "TSDate=2026-12-01T00:00:00", "TSAmount=99", "TSStatus=Billed")
        Item(Folder("NS Transactions").Items, "IPM.Post.NSTransaction", "TXID=T1", "AccountID=A1", "NSAccountID=7", "NSTransaction=Invoice")
        Start()
        Run("CheckNSTransactions")
        Dim post = Saved("NS Transactions").Items.Find("[TXID] = 'T1'")
        Assert.Equal("20", Prop(post, "NSTXID"))
        Assert.Equal("150.5", Prop(post, "TSAmount"))
        Assert.Equal("Open", Prop(post, "TSStatus"))
    End Sub

    ' a new post skips the transactions the account's earlier posts of that type already hold
    <Fact>
    Public Sub LinksANewTransactionPostToAnUnlinkedTransaction()
        Record("transactions", "NSTXID=20", "Type=_invoice", "NSAccountID=7", "TSDate=" & Date.Now.ToString("s"), "TSAmount=150", "TSStatus=Paid")
        Record("transactions", "NSTXID=21", "Type=_invoice", "NSAccountID=7", "TSDate=" & Date.Now.ToString("s"), "TSAmount=99", "TSStatus=Paid")
        Record("transactions", "NSTXID=22", "Type=_invoice", "NSAccountID=7", "TSDate=2026-01-05T00:00:00", "TSAmount=75", "TSStatus=Open")
        Item(Folder("NS Transactions").Items, "IPM.Post.NSTransaction", "TXID=T1", "AccountID=A1", "NSAccountID=7", "NSTransaction=Invoice", "NSTXID=20")
        Item(Folder("NS Transactions").Items, "IPM.Post.NSTransaction", "TXID=T2", "AccountID=A1", "NSAccountID=7", "NSTransaction=Invoice", "NSTXID=21")
        Item(Folder("NS Transactions").Items, "IPM.Post.NSTransaction", "TXID=T3", "AccountID=A1", "NSAccountID=7", "NSTransaction=Invoice")
        Start()
        Run("CheckNSTransactions")
        Assert.Equal("22", Prop(Saved("NS Transactions").Items.Find("[TXID] = 'T3'"), "NSTXID"))
    End Sub

    ' an opportunity id that no Outlook opportunity has creates nothing in NetSuite
    <Fact>
    Public Sub CreatesNoOpportunityForAnUnknownOutlookOpportunity()
        Record("customers", "NetSuiteID=7", "Company=Acme", "AccountManager=Bob")
        Start("Opportunity;7;O9")
        Assert.Empty(Rows("opportunities"))
    End Sub

    Private Shared ReadOnly HourAgo As String = Date.Now.AddHours(-1).ToString("s")

    ' whether the customer was written in the last minutes
    Private Function Changed(id As String) As Boolean
        Return CDate(Rows("customers").Single(Function(r) r.Element("NetSuiteID").Value = id).Element("Modified").Value) > Date.Now.AddMinutes(-5)
    End Function

    ' the 1,100-second timer: a linked record edited in Outlook at least 15 minutes after
    ' NetSuite's last change is pushed when a compared field differs, and only then.
    <Fact>
    Public Sub PushesChangedAccountsOnly()
        Dim acme = "Acme<br>1 Elm St<br>Springfield IL 62701<br>US"
        Record("customers", "NetSuiteID=7", "Company=Acme", "Phone=555-1234", "Address=" & acme, "Status=CUSTOMER-Closed Won", "Modified=" & HourAgo)
        Record("customers", "NetSuiteID=8", "Company=Same", "Phone=555-1234", "Address=" & acme, "Status=CUSTOMER-Closed Won", "Modified=" & HourAgo)
        Record("customers", "NetSuiteID=9", "Company=Fresh", "Phone=555-1234", "Address=" & acme, "Status=CUSTOMER-Closed Won", "Modified=" & Date.Now.ToString("s"))
        For Each a In {"7=Acme=555-9999", "8=Same=555-1234", "9=Fresh=555-9999"}
            Dim f = a.Split("="c)
            Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "NSAccountID=" & f(0), "Account Name=" & f(1), "AccountPhone=" & f(2), "Account Status=Customer",
                 "AccountAddress1=1 Elm St", "AccountCity=Springfield", "AccountState=IL", "Accountzip=62701", "AccountCountry=US")
        Next
        Start()
        Run("SearchOutlookAccounts")
        Assert.Equal("555-9999", Rows("customers").First().Element("Phone").Value)
        Assert.False(Changed("8"))
        Assert.Equal("555-1234", Rows("customers").Last().Element("Phone").Value)
    End Sub

    <Fact>
    Public Sub PushesChangedContacts()
        Record("contacts", "NetSuiteID=5", "NSAccountID=7", "FirstName=Ann", "LastName=Lee", "Company=Acme", "City=Springfield", "Modified=" & HourAgo)
        Item(Folder("Account Contacts").Items, "IPM.Contact.Account Contact", "NSContactID=5", "Account Name=Acme", ".FirstName=Ann", ".LastName=Lee",
             ".BusinessAddressCity=Chicago", ".Email1Address=ann@acme.test")
        Start()
        Run("SearchOutlookContacts")
        Dim contact = Rows("contacts").Single()
        Assert.Equal("Chicago", contact.Element("City").Value)
        Assert.Equal("ann@acme.test", contact.Element("Email").Value)
    End Sub

    <Fact>
    Public Sub PushesChangedTasksAndAppointments()
        Record("tasks", "NetSuiteID=40", "Title=Send quote", "Status=_notStarted", "Modified=" & HourAgo)
        Record("events", "NetSuiteID=41", "Title=Demo", "StartDate=2026-12-17T10:00:00", "EndDate=2026-12-17T11:00:00", "Modified=" & HourAgo)
        Item(App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items, "IPM.Task", ".Subject=Send quote", ".Status=2", "NSTaskID=40")
        Item(App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items, "IPM.Appointment", ".Subject=Demo at HQ",
             ".Start=2026-12-17 10:00", ".End=2026-12-17 11:00", "NSApptID=41")
        Start()
        Run("SearchTasks")
        Run("SearchAppts")
        Assert.Equal("_completed", Rows("tasks").Single().Element("Status").Value)
        Assert.Equal("Demo at HQ", Rows("events").Single().Element("Title").Value)
    End Sub

    ' NetSuite transactions of the last days become posts under their account, opportunities
    ' opportunity posts; known ones take NetSuite's status and amount.
    <Fact>
    Public Sub PullsTransactionsFromNetSuite()
        Dim now = Date.Now.ToString("s")
        Record("transactions", "NSTXID=30", "Type=_salesOrder", "NSAccountID=7", "TSDate=2026-12-10T00:00:00", "TSAmount=99", "TSStatus=Pending", "Modified=" & now)
        Record("transactions", "NSTXID=31", "Type=_opportunity", "NSAccountID=7", "TSDate=2027-01-10T00:00:00", "TSAmount=5000", "TSStatus=In Progress", "Modified=" & now)
        Record("transactions", "NSTXID=32", "Type=_invoice", "NSAccountID=7", "TSDate=2026-12-01T00:00:00", "TSAmount=150", "TSStatus=Paid", "Modified=" & now)
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme", "NSAccountID=7")
        Item(Folder("NS Transactions").Items, "IPM.Post.NSTransaction", "NSTXID=32", "NSAccountID=7", "TSStatus=Open", "TSAmount=150")
        Start()
        Run("SearchOutlookTransactions")
        Dim order = Saved("NS Transactions").Items.Find("[NSTXID] = '30'")
        Assert.Equal("Sales Order", Prop(order, "NSTransaction"))
        Assert.Equal("A1", Prop(order, "AccountID"))
        Assert.Equal("Paid", Prop(Saved("NS Transactions").Items.Find("[NSTXID] = '32'"), "TSStatus"))
        Dim opp = Saved("Opportunities").Items.Find("[NSOppID] = '31'")
        Assert.Equal("Acme", Prop(opp, "Opportunity Name"))
        Assert.Equal("5000", Prop(opp, "TotalPurchase"))
    End Sub

    ' Sync Now uploads the new and pushes the changed in one go
    <Fact>
    Public Sub SyncNowUploadsAndPushes()
        Record("customers", "NetSuiteID=7", "Company=Acme", "Address=Acme<br>1 Elm St<br>Springfield IL 62701<br>US", "Modified=" & HourAgo)
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme Inc", "NSAccountID=7",
             "AccountAddress1=1 Elm St", "AccountCity=Springfield", "AccountState=IL", "Accountzip=62701")
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A2", "Account Name=Newco", "Sync to NetSuite=1")
        Start()
        Run("SynNow_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"Acme Inc", "Newco"}, Rows("customers").Select(Function(c) c.Element("Company").Value))
        Assert.NotEqual("", Prop(Saved().Items.Find("[AccountID] = 'A2'"), "NSAccountID"))
    End Sub

    ' Import (All Items) copies NetSuite's records under their accounts, once
    <Fact>
    Public Sub ImportsNetSuiteRecords()
        Record("customers", "NetSuiteID=7", "Company=Acme", "Phone=555-1234", "Address=Acme<br>1 Elm St<br>Springfield IL 62701<br>US", "AccountManager=Bob")
        Record("contacts", "NetSuiteID=5", "NSAccountID=7", "FirstName=Ann", "LastName=Lee", "Email=ann@acme.test", "Address=Ann Lee<br>1 Elm St<br>Springfield IL 62701")
        Record("opportunities", "NSOppID=12", "NSAccountID=7", "OppName=Big deal", "Probability=50", "AccountManager=Bob")
        Record("transactions", "NSTXID=20", "Type=_invoice", "NSAccountID=7", "TSDate=2026-12-01T00:00:00", "TSAmount=150", "AccountManager=Bob")
        Record("notes", "NSID=30", "NSAccountID=7", "Subject=Call", "Body=Renewal", "Type=Phone Call")
        Record("messages", "NSID=31", "NSAccountID=7", "Subject=Offer", "Body=Attached", "Email=ann@acme.test")
        Dim import As New SalesOutlook.NSImport()
        import.Show()
        CType(GetType(SalesOutlook.NSImport).GetProperty("AllItems", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(import), RadioButton).Checked = True
        For i = 1 To 2
            GetType(SalesOutlook.NSImport).GetMethod("Import_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(import, {Nothing, EventArgs.Empty})
        Next
        import.Dispose()
        Assert.Equal("Springfield", Prop(Saved().Items.Find("[NSAccountID] = '7'"), "AccountCity"))
        Assert.Equal("Ann", Saved("Account Contacts").Items.Find("[NSContactID] = '5'").FirstName)
        Assert.Equal("0.5", Prop(Saved("Opportunities").Items.Find("[NSOppID] = '12'"), "Probability"))
        Assert.Equal("Invoice", Prop(Saved("NS Transactions").Items.Find("[NSTXID] = '20'"), "NSTransaction"))
        Assert.Equal({"Phone Call", "Email"}, Saved("Notes").Items.Cast(Of Object).Select(Function(n) Prop(n, "Type")))
        Assert.Equal(1, Saved().Items.Count)
    End Sub

    ' the timer's tick runs the uploads, but not while another sync runs
    <Fact>
    Public Sub TimerTickUploadsUnlessASyncRuns()
        Item(Folder().Items, "IPM.Post.SalesOutlook_2000", "AccountID=A1", "Account Name=Acme", "Sync to NetSuite=1")
        Start()
        Dim syncing = GetType(SalesOutlook.Main).GetField("Syncing", BindingFlags.NonPublic Or BindingFlags.Instance)
        syncing.SetValue(Form, True)
        Run("Timer1_Tick", Nothing, EventArgs.Empty)
        Assert.Empty(Rows("customers"))
        syncing.SetValue(Form, False)
        Run("Timer1_Tick", Nothing, EventArgs.Empty)
        Assert.Equal("Acme", Rows("customers").Single().Element("Company").Value)
    End Sub
End Class
