Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The ribbon's jobs (Ribbon2.OnMyButtonClick and the other callbacks of the ribbon XML), each a
' control pressed in OfficeHost on the starter mailbox with the items the job needs, and the CRM
' folder IDs under the JalviLin options key (where the button handler reads them).
Partial Public Class AddInTests
    Private NotInheritable Class Ribbon14
        Private ReadOnly F As AddInFixture
        Friend ReadOnly Session As Outlook.NameSpace
        Friend ReadOnly Profiles As Outlook.MAPIFolder

        Friend Sub New(fixture As AddInFixture)
            F = fixture
            Dim options = AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            options.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
            options.SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
            options.SetValue("UserName", "Rep One")
            Session = F.Host.Application.Session
            Profiles = Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000")
        End Sub

        Friend Function Click(id As String, ParamArray buttons As String()) As List(Of String)
            Return MappingTests.Answering(Sub() F.Host.Click(id), buttons)
        End Function

        Friend Function Explorer() As Outlook.Explorer
            Return F.Host.Application.ActiveExplorer
        End Function

        ' the item shown in the newest inspector, which the test then closes
        Friend Function Shown() As Object
            Dim inspector = F.Host.Application.ActiveInspector
            If inspector Is Nothing Then Return Nothing
            Dim item = inspector.CurrentItem
            CType(inspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
            Return item
        End Function

        Friend Function Opened(Of T As Form)() As T
            Dim form = Application.OpenForms.OfType(Of T)().LastOrDefault()
            If form IsNot Nothing Then form.Close()
            Return form
        End Function

        Friend Function Contact(folder As Outlook.MAPIFolder, messageClass As String, first As String, last As String, email As String) As Outlook.ContactItem
            Dim c As Outlook.ContactItem = folder.Items.Add(messageClass)
            c.FirstName = first
            c.LastName = last
            c.FullName = first & " " & last
            c.Email1Address = email
            c.CompanyName = "Acme"
            c.Save()
            Return c
        End Function

        Friend Sub SelectIn(folder As Outlook.MAPIFolder, ParamArray items As Object())
            Explorer.CurrentFolder = folder
            For Each item In items
                Explorer.AddToSelection(item)
            Next
        End Sub

        ' a report kept in the mailbox as a document with its file attached
        Friend Sub Report(folder As Outlook.MAPIFolder, name As String)
            Dim file = Path.Combine(F.Dir, name)
            IO.File.WriteAllText(file, name)
            Dim doc = folder.Items.Add("IPM.Document")
            doc.Subject = name
            doc.Attachments.Add(file)
            doc.Save()
        End Sub

        ' the report names a report window lists
        Friend Shared Function Reports(form As Form) As String()
            Return CType(form.Controls.Find("List1", True).Single(), ListBox).Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
        End Function

        Friend Function Ribbon() As MiveDex.Ribbon2
            Return F.AddIn.GetType().GetField("MyRibbon").GetValue(F.AddIn)
        End Function
    End Class

    ' a call from a selected account contact opens a "  Call" note linked to it; from the
    ' open contact a "Phone Call" note, and the contact is stamped as called.
    <Fact>
    Public Sub CallOpensACallNoteForTheContact()
        Dim r As New Ribbon14(F)
        Dim ann = r.Contact(r.Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact", "Ann", "Call", "ann@call.example")
        ann.UserProperties("ContactID").Value = "C-ANN"
        ann.Save()
        r.SelectIn(r.Profiles.Folders("Account Contacts"), ann)
        r.Click("CallItemExplorer")
        Dim note As Outlook.PostItem = r.Shown()
        Assert.Equal("Call to Ann Call", note.Subject)
        Assert.Equal("  Call", note.UserProperties("Type").Value)
        Assert.Equal("C-ANN", note.UserProperties("ContactID").Value)
        Assert.Equal("Notes", note.Parent.Name)
        ann.Display()
        r.Click("CallContact")
        note = r.Shown()
        Assert.Equal("Phone Call", note.UserProperties("Type").Value)
        Assert.StartsWith(Now.ToShortDateString(), ann.Body)
        Assert.Contains(" Called ", ann.Body)
        r.Shown()
    End Sub

    ' Reminders lists the account contacts whose CRM reminder is due.
    <Fact>
    Public Sub RemindersListsDueContacts()
        Dim r As New Ribbon14(F)
        Dim due = r.Contact(r.Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact", "Fay", "Due", "fay@due.example")
        due.ReminderSet = True
        due.ReminderTime = Now.AddDays(-1)
        due.Save()
        r.Click("CRMReminder")
        Dim window = Application.OpenForms.OfType(Of MiveDex.ContactReminder)().Last()
        window.Hide()
        Dim grid As DataGridView = window.Controls.Find("ContactReminders", True).Single()
        Assert.Contains("Fay Due", grid.Rows.Cast(Of DataGridViewRow)().Select(Function(row) CStr(row.Cells(0).Value)))
    End Sub

    ' Refresh Cache writes the INI caches of the CRM setup, drop-downs and system folders
    ' (on the settings tests' mailbox, drop-down and System Folder record, and a setup post).
    <Fact>
    Public Sub CacheWritesTheIniCaches()
        Dim r As New Ribbon14(F)
        MappingTests.Mailbox(F)
        Dim setup = CType(r.Profiles.Parent, Outlook.MAPIFolder).Items.Add("IPM.Post.SalesOutlookSetup")
        setup.Subject = "Setup"
        setup.Save()
        r.Click("Cache")
        setup.Delete()
        For Each ini In {"SOSetup.ini", "SOFolderDropDowns.ini", "SOSystemFolder.ini"}
            Assert.True(File.Exists(Path.Combine(F.Dir, "appdata/SalesOutlook", ini)), ini)
        Next
    End Sub

    ' the check boxes of a mail being written ask for read and delivery receipts and mark
    ' it personal (not to be filed); unchecked, they undo it.
    <Fact>
    Public Sub CheckBoxesSetReceiptsAndSensitivity()
        Dim r As New Ribbon14(F)
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Display()
        r.Click("ReadReceipt")
        r.Click("DoNotAutoFile")
        Assert.True(mail.ReadReceiptRequested And mail.OriginatorDeliveryReportRequested)
        Assert.Equal(Outlook.OlSensitivity.olPersonal, mail.Sensitivity)
        r.Click("DoNotAutoFile")
        Assert.Equal(Outlook.OlSensitivity.olNormal, mail.Sensitivity)
        r.Shown()
        ' in the reading pane's reply (no window open): the draft answering the selected mail
        Dim received As Outlook.MailItem = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add("IPM.Note")
        received.Subject = "Price list"
        received.Save()
        Dim reply As Outlook.MailItem = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts).Items.Add("IPM.Note")
        reply.Subject = "RE: Price list"
        reply.Save()
        r.SelectIn(received.Parent, received)
        r.Click("ReadReceiptEX")
        Assert.True(reply.ReadReceiptRequested)
    End Sub

    ' an open task or appointment becomes the CRM form, saved and reopened.
    <Fact>
    Public Sub ConvertsTaskAndAppointmentToTheCrmForms()
        Dim r As New Ribbon14(F)
        Dim task As Outlook.TaskItem = F.Host.Application.CreateItem(Outlook.OlItemType.olTaskItem)
        task.Subject = "Follow up"
        task.Display()
        r.Click("ConvertTaskToJalviLin")
        Dim reopened As Outlook.TaskItem = r.Shown()
        Assert.Equal("IPM.Task.JalviLinTask", reopened.MessageClass)
        Assert.Equal("IPM.Task.JalviLinTask", r.Session.GetItemFromID(reopened.EntryID).MessageClass)
        Dim appt As Outlook.AppointmentItem = F.Host.Application.CreateItem(Outlook.OlItemType.olAppointmentItem)
        appt.Subject = "Visit"
        appt.Display()
        r.Click("ConvertApptToJalviLin")
        Assert.Equal("IPM.Appointment.JalviLinAppt", CType(r.Shown(), Outlook.AppointmentItem).MessageClass)
    End Sub

    ' CRM Setup opens the setup post beside Account Profiles.
    <Fact>
    Public Sub SetupOpensTheSetupPost()
        Dim r As New Ribbon14(F)
        Dim root As Outlook.MAPIFolder = r.Profiles.Parent
        Dim setup = root.Items.Add("IPM.Post.JalviLinSetup")
        setup.Subject = "JalviLin Setup"
        setup.Save()
        r.Click("JalviLinSetup")
        Assert.Equal("JalviLin Setup", r.Shown().Subject)
    End Sub

    ' Map It (shown over Account Profiles) sends the browser (here Internet Explorer) a
    ' directions URL with one stop per selected account.
    <Fact>
    Public Sub MapItRoutesThroughTheSelectedAccounts()
        Dim r As New Ribbon14(F)
        AddInFixture.Key("SOFTWARE\\SalesOutlook").SetValue("Browser", "Internet Explorer")
        Dim stops As New List(Of Object)
        For Each a In {({"1 Main St", "Dayton", "OH"}), ({"5 Elm Rd", "Akron", "OH"})}
            Dim account = r.Profiles.Items.Add("IPM.Post.Account Profile")
            account.Subject = a(0)
            account.UserProperties("AccountAddress1").Value = a(0)
            account.UserProperties("AccountCity").Value = a(1)
            account.UserProperties("AccountState").Value = a(2)
            account.Save()
            stops.Add(account)
        Next
        r.SelectIn(r.Profiles, stops.ToArray())
        Assert.True(F.Host.Window.Controls.Find("MapIt", True).Single().Visible)
        r.Click("MapIt")
        Dim browser = Application.OpenForms.Cast(Of Form)().Last()
        browser.Close()
        Assert.Equal("https://www.google.com/maps/dir/1+Main+St+Dayton+OH/5+Elm+Rd+Akron+OH", browser.Text)
    End Sub

    ' Web to Lead reads the open web-form mail into a new lead in Leads, by the built-in
    ' field labels (either template's), or by those of a Web2Lead drop-down; the lead's account name
    ' and manager (the user) are the fields every reader of a lead uses.
    <Fact>
    Public Sub WebToLeadParsesTheMailIntoALead()
        Dim r As New Ribbon14(F)
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = "Website enquiry"
        Dim form = "Full Name: Bea Lead" & vbCrLf & "Email Address: bea@lead.example" & vbCrLf & "Company name: Lead Co" & vbCrLf & "Phone: 555-0100" & vbCrLf & "Lead Source: Trade show" & vbCrLf
        mail.Body = form
        Dim toLead = Function() As Outlook.ContactItem
                         mail.Display()
                         r.Click("web2lead")
                         Dim made As Outlook.ContactItem = r.Shown()
                         r.Shown()
                         Assert.Equal("IPM.Contact.Lead", made.MessageClass)
                         Assert.Equal("Leads", made.Parent.Name)
                         Assert.Equal("bea@lead.example", made.Email1Address)
                         Assert.Equal("Lead Co", made.UserProperties("Account Name").Value)
                         Assert.Equal("Rep One", made.UserProperties("Account Manager").Value)
                         Return made
                     End Function
        ' no Web2Lead drop-down: the built-in labels
        Dim lead = toLead()
        Assert.Equal("Bea Lead", lead.FullName)
        Assert.Equal("Lead Co", lead.CompanyName)
        Assert.Equal("555-0100", lead.BusinessTelephoneNumber)
        Assert.Equal("Trade show", lead.UserProperties("Lead Source").Value)
        ' the other template's labels, of other lengths
        mail.Body = "Contact name: Bea Lead" & vbCrLf & "Email: bea@lead.example" & vbCrLf & "Company name: Lead Co" & vbCrLf & "Zip code: 45402" & vbCrLf
        lead = toLead()
        Assert.Equal("Bea Lead", lead.FullName)
        Assert.Equal("45402", lead.BusinessAddressPostalCode)
        mail.Body = form
        ' a Web2Lead drop-down's labels
        Dim labels = r.Profiles.Folders("Drop Downs").Items.Add("IPM.Post.Drop Down")
        labels.Subject = "Web form"
        labels.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText).Value = "Web2Lead"
        For Each l In {"Full Name:", "Email Address:", "Company name:", "Phone:"}.Select(Function(x, i) Tuple.Create(x, i + 1))
            labels.UserProperties.Add("Web2Lead" & l.Item2, Outlook.OlUserPropertyType.olText).Value = l.Item1
        Next
        labels.Save()
        lead = toLead()
        labels.Delete()
        Assert.Equal("Bea Lead", lead.FullName)
        Assert.Equal("Lead Co", lead.CompanyName)
    End Sub

    ' the buttons that open another window of the add-in open it.
    <Fact>
    Public Sub ButtonsOpenTheirWindows()
        Dim r As New Ribbon14(F)
        r.Click("AccountProfilesSelect")
        Assert.NotNull(r.Opened(Of MiveDex.SalesOutlookFolderSettings)())
        r.Click("SetFilter")
        Assert.NotNull(r.Opened(Of MiveDex.SetFilter)())
        r.Click("CreateNote")
        Assert.NotNull(r.Opened(Of MiveDex.dlgSend)())
        r.Click("EmailCampaignTemplates")
        Assert.NotNull(r.Opened(Of MiveDex.EmailCampaign)())
        r.Click("EmailTemplatesEx")
        Assert.NotNull(r.Opened(Of MiveDex.EmailTemplates)())
        r.Click("Search")
        Assert.NotNull(r.Opened(Of SalesOutlookExcel.SearchAnyForm)())
    End Sub

    ' Search finds records by the search cache's definitions (sosystemfolder.ini); a
    ' double-click on a found row opens its record.
    <Fact>
    Public Sub SearchOpensTheFoundRecord()
        Dim r As New Ribbon14(F)
        Dim ini = Path.Combine(F.Dir, "appdata/SalesOutlook/SOSystemFolder.ini")
        File.WriteAllText(ini, "[Account Profiles]" & vbLf & "Display in=FIND" & vbLf & "FindDefinition=Find Accounts" & vbLf &
            "[Find Accounts]" & vbLf & "ColumnName1=Account" & vbLf & "FieldName1=&H0037001E" & vbLf & "Folderpath=Account Profiles" & vbLf &
            "RestrictionClause=[Subject] >= '<<mString>>' And [Subject] < '<<UpperLimit>>'" & vbLf)
        Dim key = AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        key.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        key.SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        Dim account = r.Profiles.Items.Add("IPM.Post.Account Profile")
        account.Subject = "Quill Search Co"
        account.Save()
        r.Click("Search")
        Dim form = Application.OpenForms.OfType(Of SalesOutlookExcel.SearchAnyForm)().Last()
        Try
            form.Controls.Find("SearchString", True).Single().Text = "Quill"
            CType(form.Controls.Find("SearchButton", True).Single(), Button).PerformClick()
            Dim grid As DataGridView = form.Controls.Find("lstItem", True).Single()
            ' a double-click on a cell's text: a content click, then both double-click events
            MappingTests.Answering(Sub()
                                       For Each raise In {"OnCellContentClick", "OnCellDoubleClick", "OnCellContentDoubleClick"}
                                           GetType(DataGridView).GetMethod(raise, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(0, 0)})
                                       Next
                                   End Sub, "OK")
            Assert.Equal(CStr(account.EntryID), CStr(r.Shown().EntryID))
        Finally
            form.Close()
            File.Delete(ini)
        End Try
    End Sub

    ' Users opens Outlook's Select Names dialog (closed here, which cancels it).
    <Fact>
    Public Sub UsersOpensSelectNames()
        Dim r As New Ribbon14(F)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each d In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Text = "Select Names").ToList()
                                   seen.Add(d.Text)
                                   d.Close()
                               Next
                           End Sub
        t.Start()
        F.Host.Click("UserSelect")
        t.Stop()
        Assert.Equal({"Select Names"}, seen)
    End Sub


    ' the Excel dashboard lists the Excel reports and loads the chosen one in
    ' %ProgramFiles(x86)%\SalesOutlook\ExcelDashBoard.exe, spaces as "~".
    <Fact>
    Public Sub ExcelDashboardLoadsTheChosenReport()
        Dim r As New Ribbon14(F)
        r.Report(r.Profiles.Folders("Reports"), "Sales Totals.xlsx")
        r.Report(r.Profiles.Folders("Reports"), "Pipeline.rdl")
        Dim log = Path.Combine(F.Dir, "excel.txt")
        Dim pf = Path.Combine(F.Dir, "pfexcel")
        Dim program = Path.Combine(pf, "SalesOutlook/ExcelDashBoard.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(program))
        File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$*"" > '" & log & "'" & vbLf)
        Process.Start("chmod", "+x '" & program & "'").WaitForExit()
        Dim before = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        Environment.SetEnvironmentVariable("ProgramFiles(x86)", pf)
        Try
            r.Click("ExcelDashBoard")
            Dim window = Application.OpenForms.OfType(Of MiveDex.frmSpreadsheet)().Last()
            Assert.Equal({"Sales Totals.xlsx"}, r.Reports(window))
            MappingTests.Click(window, "LoadDocument")
            For i = 1 To 50
                If File.Exists(log) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("Sales~Totals.xlsx", File.ReadAllText(log).Trim())
        Finally
            Environment.SetEnvironmentVariable("ProgramFiles(x86)", before)
        End Try
    End Sub

    ' Power BI lists the .rdl reports and saves the chosen one's file to open it.
    <Fact>
    Public Sub PowerBISavesTheChosenReport()
        Dim r As New Ribbon14(F)
        r.Report(r.Profiles.Folders("Reports"), "Pipeline.rdl")
        r.Click("PowerBI")
        Dim window = Application.OpenForms.OfType(Of MiveDex.frmPowerBI)().Last()
        Assert.Equal({"Pipeline.rdl"}, r.Reports(window))
        MappingTests.Click(window, "LoadDocument")
        Assert.Equal("Pipeline.rdl", File.ReadAllText(Path.Combine(F.Dir, "appdata/SalesOutlook/Pipeline.rdl")))
    End Sub

    ' Crystal Reports lists the .RPT reports beside Account Profiles and shows the chosen
    ' one in the viewer.
    <Fact>
    Public Sub CrystalReportsShowsTheChosenReport()
        Dim r As New Ribbon14(F)
        r.Report(r.Profiles.Parent, "Accounts.RPT")
        r.Click("CrystalReports")
        Dim window = Application.OpenForms.OfType(Of MiveDex.frmReports)().Last()
        Dim grid = CType(window.Controls.Find("lstItem", True).Single(), DataGridView)
        Assert.Equal("Accounts.RPT", grid.Rows(0).Cells(0).Value)
        grid.Rows(0).Selected = True
        MappingTests.Click(window, "RUNREPORT")
        window.Close()
        Dim viewer = Application.OpenForms.OfType(Of MiveDex.frmDispRpt11)().Last()
        viewer.Close()
        Assert.EndsWith("SalesOutlook\Accounts.RPT", CStr(viewer.CrystalReportViewer1.ReportSource))
    End Sub

    ' Access Reports opens the reports database (the mapping's JalviLinReports.mdb) in
    ' Access, visibly.
    <Fact>
    Public Sub AccessReportsOpensTheDatabase()
        Dim r As New Ribbon14(F)
        File.WriteAllBytes(Path.Combine(F.Dir, "appdata/JalviLin/JalviLinReports.mdb"), {})
        r.Click("AccessReports")
        Dim access = Application.OpenForms.Cast(Of Form)().Last()
        access.Close()
        Assert.Equal("Microsoft Access - jalvilinreports.mdb", access.Text)
    End Sub

    ' Dashboard starts the CRM from %ProgramFiles(x86)%\JalviLin.
    <Fact>
    Public Sub DashboardStartsTheCrm()
        Dim r As New Ribbon14(F)
        Dim pf = Path.Combine(F.Dir, "pfdash")
        Dim log = Path.Combine(F.Dir, "dashboard.txt")
        Dim crm = Path.Combine(pf, "JalviLin/JalviLinCRM.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(crm))
        File.WriteAllText(crm, "#!/bin/sh" & vbLf & "echo started > '" & log & "'" & vbLf)
        Process.Start("chmod", "+x '" & crm & "'").WaitForExit()
        Dim before = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        Environment.SetEnvironmentVariable("ProgramFiles(x86)", pf)
        Try
            ' a CRM already running (another test's stand-in) would be brought forward instead
            For i = 1 To 700
                If Process.GetProcessesByName("JalviLinCRM").Length = 0 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            r.Click("Dashboard")
            For i = 1 To 50
                If File.Exists(log) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.True(File.Exists(log))
        Finally
            Environment.SetEnvironmentVariable("ProgramFiles(x86)", before)
        End Try
    End Sub

    ' the folder buttons switch the explorer to the CRM folders; a Big Button setting
    ' sends one elsewhere.
    <Fact>
    Public Sub FolderButtonsSwitchTheExplorer()
        Dim r As New Ribbon14(F)
        Dim big = AddInFixture.Key("SOFTWARE\\SalesOutlook")
        For Each pair In {({"AccountContacts", "Account Contacts"}), ({"Leads", "Leads"}), ({"Notes", "Notes"}), ({"DropDowns", "Drop Downs"}), ({"AccountProfiles", "Account Profiles"})}
            r.Click(pair(0))
            Assert.Equal(pair(1), r.Explorer.CurrentFolder.Name)
        Next
        big.SetValue("BigButtonFolder5", "Account Profiles")
        Try
            r.Click("Inbox")
            r.Click("Notes")
            Assert.Equal("Account Profiles", r.Explorer.CurrentFolder.Name)
        Finally
            big.SetValue("BigButtonFolder5", "")
        End Try
    End Sub

    ' Open Contact on a received mail opens the sender's account contact, or makes one.
    <Fact>
    Public Sub OpenContactOpensTheSendersContact()
        Dim r As New Ribbon14(F)
        r.Contact(r.Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact", "Cy", "Sender", "cy@sender.example")
        Dim mail As Outlook.MailItem = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add("IPM.Note")
        mail.Subject = "Hello"
        mail.SenderEmailAddress = "cy@sender.example"
        mail.Save()
        mail.Display()
        r.Click("OpenContact")
        Dim found As Outlook.ContactItem = r.Shown()
        r.Shown()
        Assert.Equal("cy@sender.example", found.Email1Address)
        ' a sender found nowhere: asked, it becomes an account contact with the mail filed as its note
        Dim stranger As Outlook.MailItem = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add("IPM.Note")
        stranger.Subject = "Introduction"
        stranger.SenderEmailAddress = "dan@newco.com"
        stranger.Save()
        stranger.Display()
        r.Click("OpenContact", "Yes")
        Dim made As Outlook.ContactItem = r.Shown()
        r.Shown()
        Assert.Equal("newco", made.CompanyName)
        Assert.Equal("dan@newco.com", made.Email1Address)
        Dim note As Outlook.PostItem = r.Profiles.Folders("Notes").Items.Find("[Subject] = 'Introduction'")
        Assert.Equal("Email (Received)", note.UserProperties("Type").Value)
        Assert.Equal(made.UserProperties("ContactID").Value, note.UserProperties("ContactID").Value)
        Assert.Equal(1, note.Attachments.Count)
        ' a sent mail's recipient found nowhere becomes the contact, not the sender (the user)
        Dim sent As Outlook.MailItem = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Add("IPM.Note")
        sent.Subject = "Proposal"
        sent.SenderEmailAddress = "me@mycompany.com"
        sent.Recipients.Add("fay@farco.com")
        sent.Save()
        sent.Display()
        r.Click("OpenContact", "Yes")
        made = r.Shown()
        r.Shown()
        Assert.Equal("fay@farco.com", made.Email1Address)
    End Sub

    ' a personal contact made an account contact (no account picked) and a lead: copies
    ' with the CRM class, moved to the CRM folders, owned by the user.
    <Fact>
    Public Sub PersonalContactBecomesAccountContactAndLead()
        Dim r As New Ribbon14(F)
        Dim personal = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Dim dee = r.Contact(personal, "IPM.Contact", "Dee", "Personal", "dee@personal.example")
        dee.Display()
        Dim boxes = r.Click("CreateContact", "No", "OK")
        r.Shown()
        Assert.Equal(2, boxes.Count)
        Dim made As Outlook.ContactItem = r.Profiles.Folders("Account Contacts").Items.Find("[Email1Address] = 'dee@personal.example'")
        Assert.Equal("IPM.Contact.Account Contact", made.MessageClass)
        Assert.Equal("Rep One", made.UserProperties("Account Manager").Value)
        r.SelectIn(personal, dee)
        r.Click("LeadItemExplorer", "OK")
        Dim lead As Outlook.ContactItem = CType(r.Profiles.Parent, Outlook.MAPIFolder).Folders("Leads").Items.Find("[Email1Address] = 'dee@personal.example'")
        Assert.Equal("IPM.Contact.Lead", lead.MessageClass)
        Assert.NotEqual("", lead.UserProperties("ContactID").Value)
        Assert.NotNull(personal.Items.Find("[Email1Address] = 'dee@personal.example'"))
    End Sub

    ' asked to search for an account, Make Account Contact opens the account list
    ' (ContactList.List); cancelled, the contact is made without one.
    <Fact>
    Public Sub MakeAccountContactSearchesAccountsInTheContactList()
        Dim r As New Ribbon14(F)
        Dim personal = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        Dim gus = r.Contact(personal, "IPM.Contact", "Gus", "Pick", "gus@pick.example")
        gus.Display()
        Dim lists As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each d In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Assembly.GetName().Name = "ContactList").ToList()
                                   lists.Add(d.Text)
                                   d.Close()
                               Next
                           End Sub
        t.Start()
        r.Click("CreateContact", "Yes", "OK")
        t.Stop()
        r.Shown()
        Assert.Equal(1, lists.Count)
        Assert.NotNull(r.Profiles.Folders("Account Contacts").Items.Find("[Email1Address] = 'gus@pick.example'"))
    End Sub

    ' Save as Template files a copy of the open mail, without recipients, as an
    ' "Email Blast" drop-down.
    <Fact>
    Public Sub SaveAsTemplateFilesAnEmailBlastDropDown()
        Dim r As New Ribbon14(F)
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = "Spring offer"
        mail.To = "x@y.example"
        mail.Display()
        r.Click("SaveEmailTemplate", "Yes", "OK")
        r.Shown()
        Dim template = r.Profiles.Folders("Drop Downs").Items.Find("[Subject] = 'Spring offer'")
        Assert.Equal("IPM.Post.Drop Down", template.MessageClass)
        template.Delete()
        Assert.Equal("Email Blast", template.UserProperties("RecordType").Value)
        Assert.Equal("", template.To)
    End Sub

    ' Send Later defers the open mail's delivery; Remind Me flags it.
    <Fact>
    Public Sub SendLaterAndRemindMe()
        Dim r As New Ribbon14(F)
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = "Later"
        mail.Display()
        r.Click("SendLater")
        r.Click("aWeek2")
        Assert.Equal(Now.AddDays(14).Date, mail.DeferredDeliveryTime.Date)
        r.Click("RemindMe")
        r.Click("Day1")
        Assert.True(mail.ReminderSet)
        Assert.Equal(Now.AddDays(1).Date, mail.TaskDueDate.Date)
        r.Shown()
    End Sub

    ' the note type menu lists the "Note Type" drop-downs; picking one sets the type.
    <Fact>
    Public Sub NoteTypePickerSetsTheNoteType()
        Dim r As New Ribbon14(F)
        Dim dropDown = r.Profiles.Folders("Drop Downs").Items.Add("IPM.Post.Drop Down")
        dropDown.Subject = "Site Visit"
        dropDown.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText).Value = "Note Type"
        dropDown.Save()
        Dim mail As Outlook.MailItem = r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add("IPM.Note")
        mail.Subject = "Typed"
        mail.Save()
        mail.Display()
        r.Click("NoteTypeMenu")
        Dim id = Enumerable.Range(1, 20).Select(Function(i) "Type" & i).First(Function(t) r.Ribbon().GetNoteType(Nothing).Contains("id=""" & t & """ label=""Site Visit"""))
        r.Click(id)
        r.Shown()
        Assert.Equal("Site Visit", GetType(MiveDex.Ribbon2).Assembly.GetType("MiveDex.Mapping").GetField("MyNoteType").GetValue(Nothing))
        ' a type whose name holds an ampersand is listed and picked too
        dropDown.Subject = "Q&A Call"
        dropDown.Save()
        r.Click("NoteTypeMenu")
        r.Click(Enumerable.Range(1, 20).Select(Function(i) "Type" & i).First(Function(t) r.Ribbon().GetNoteType(Nothing).Contains("id=""" & t & """ label=""Q&amp;A Call""")))
        dropDown.Delete()
        Assert.Equal("Q&A Call", GetType(MiveDex.Ribbon2).Assembly.GetType("MiveDex.Mapping").GetField("MyNoteType").GetValue(Nothing))
    End Sub

    ' a report whose name holds an apostrophe is found and saved too
    <Fact>
    Public Sub PowerBISavesAReportWithAnApostrophe()
        Dim r As New Ribbon14(F)
        r.Report(r.Profiles.Folders("Reports"), "O'Neil Pipeline.rdl")
        r.Click("PowerBI")
        Dim window = Application.OpenForms.OfType(Of MiveDex.frmPowerBI)().Last()
        CType(window.Controls.Find("List1", True).Single(), ListBox).SelectedItem = "O'Neil Pipeline.rdl"
        MappingTests.Answering(Sub() MappingTests.Click(window, "LoadDocument"), "OK")
        Assert.Equal("O'Neil Pipeline.rdl", File.ReadAllText(Path.Combine(F.Dir, "appdata/SalesOutlook/O'Neil Pipeline.rdl")))
    End Sub

    ' a personal contact without an e-mail address is made an account contact with its own
    ' ContactID; the other account contacts do not count as found.
    <Fact>
    Public Sub PersonalContactWithoutEmailBecomesAccountContact()
        Dim r As New Ribbon14(F)
        r.Contact(r.Profiles.Folders("Account Contacts"), "IPM.Contact.Account Contact", "Ona", "There", "ona@there.example")
        Dim eve = r.Contact(r.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts), "IPM.Contact", "Eve", "Blank", "")
        eve.Display()
        r.Click("CreateContact", "No", "OK")
        r.Shown()
        Assert.Single(r.Profiles.Folders("Account Contacts").Items.Cast(Of Object)().OfType(Of Outlook.ContactItem)().
            Where(Function(c) c.FullName = "Eve Blank" AndAlso Convert.ToString(c.UserProperties("ContactID")?.Value) <> ""))
    End Sub

    ' Send Later 4 Weeks defers the open mail 28 days; Remind Me 4 Weeks flags it, due in 28 days.
    <Fact>
    Public Sub FourWeeksAndRemindMeFlagsTheMail()
        Dim r As New Ribbon14(F)
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = "Flag me"
        mail.Display()
        r.Click("SendLater")
        r.Click("aWeek4")
        Assert.Equal(Now.AddDays(28).Date, mail.DeferredDeliveryTime.Date)
        r.Click("RemindMe")
        r.Click("Week4")
        Assert.Equal(Outlook.OlFlagStatus.olFlagMarked, mail.FlagStatus)
        Assert.Equal(Now.AddDays(28).Date, mail.FlagDueBy.Date)
        r.Shown()
    End Sub

    ' Refresh Cache keeps the setup post's "Allow all to reassign" when no SOSetup.ini was
    ' there before it.
    <Fact>
    Public Sub CacheKeepsTheSetupPostsAllowAllToReassign()
        Dim r As New Ribbon14(F)
        MappingTests.Mailbox(F)
        Dim root = CType(r.Profiles.Parent, Outlook.MAPIFolder)
        ' the cache reads the first setup post, so this one is made the only one
        root.Items.Cast(Of Object)().OfType(Of Outlook.PostItem)().Where(Function(p) p.MessageClass = "IPM.Post.SalesOutlookSetup").ToList().ForEach(Sub(p) p.Delete())
        Dim setup = root.Items.Add("IPM.Post.SalesOutlookSetup")
        setup.Subject = "Setup"
        setup.UserProperties.Add("Allow all to reassign", Outlook.OlUserPropertyType.olYesNo).Value = True
        setup.Save()
        Dim ini = Path.Combine(F.Dir, "appdata/SalesOutlook/SOSetup.ini")
        File.Delete(ini)
        r.Click("Cache")
        setup.Delete()
        Assert.Contains("Allow all to reassign=True", File.ReadAllText(ini))
    End Sub

End Class
