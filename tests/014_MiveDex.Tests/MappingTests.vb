Imports System.IO
Imports System.Windows.Forms
Imports Mono.Data.Sqlite
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The reports database and the INI caches (Mapping.map with the cache, from the settings window's
' Save) on the starter mailbox with an opportunity, a drop-down record, a System
' Folder record and the database attachment (and the setup post while the cache is made).
<Collection("AddIn")>
Public Class MappingTests
    Private ReadOnly F As AddInFixture

    Public Sub New(fixture As AddInFixture)
        F = fixture
    End Sub

    ' Runs a job that asks or tells in message or input boxes (modal: a timer ticking in their loop
    ' presses the button named for each box in turn, the last name for any later box); returns
    ' each box's title.
    Friend Shared Function Answering(job As Action, ParamArray answers As String()) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(b) b.Modal AndAlso b.Text <> "Select Folder").ToList()
                                   Dim answer = answers(Math.Min(seen.Count, answers.Length - 1))
                                   seen.Add(box.Text)
                                   Dim press = box.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer)
                                   If press IsNot Nothing Then press.PerformClick() Else box.Close()
                               Next
                           End Sub
        t.Start()
        Try
            job()
        Finally
            t.Stop()
        End Try
        Return seen
    End Function

    ' the settings window as the ribbon opens it, and a click on one of its buttons
    Friend Shared Function Settings() As MiveDex.SalesOutlookFolderSettings
        Dim window As New MiveDex.SalesOutlookFolderSettings()
        window.Show()
        Return window
    End Function

    Friend Shared Sub Click(window As Form, button As String)
        CType(window.Controls.Find(button, True).Single(), Button).PerformClick()
    End Sub

    Friend Shared Sub Mailbox(F As AddInFixture)
        Dim session = F.Host.Application.Session
        Dim profiles = session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000")
        Dim root As Outlook.MAPIFolder = profiles.Parent
        If root.Items.Find("[Subject] = 'JalviLinReports.so'") IsNot Nothing Then Exit Sub
        Dim empty = Path.Combine(F.Dir, "JalviLinReports.so")
        File.WriteAllBytes(empty, {})
        Dim doc = root.Items.Add("IPM.Document")
        doc.Subject = "JalviLinReports.so"
        doc.Attachments.Add(empty)
        doc.Save()
        Dim opportunities = profiles.Folders("Opportunities")
        opportunities.UserDefinedProperties.Add("Next Steps-Memo", Outlook.OlUserPropertyType.olText)
        opportunities.UserDefinedProperties.Add("Quoted", Outlook.OlUserPropertyType.olYesNo)
        opportunities.UserDefinedProperties.Add("A Field Name Longer Than Thirty-Two", Outlook.OlUserPropertyType.olText)
        Dim opp = opportunities.Items.Add("IPM.Post.Opportunity")
        opp.Subject = "Acme renewal"
        opp.UserProperties("Opportunity Name").Value = "Acme renewal"
        opp.UserProperties("TotalPurchase").Value = 5000
        opp.Save()
        Dim dropDown = profiles.Folders("Drop Downs").Items.Add("IPM.Post.Drop Down")
        dropDown.Subject = "Phone Call"
        dropDown.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText).Value = "Note Type"
        dropDown.Save()
        Dim system = root.Folders("System Folder").Items.Add("IPM.Post")
        system.Subject = "Accounts"
        system.UserProperties.Add("RecordType", Outlook.OlUserPropertyType.olText).Value = "Folder Default"
        system.UserProperties.Add("Folder Name", Outlook.OlUserPropertyType.olText).Value = "Account Profiles"
        system.Save()
        Dim options = AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        options.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        options.SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
    End Sub

    Private Function Query(sql As String) As Object
        Using db As New SqliteConnection("Data Source=" & Path.Combine(F.Dir, "appdata/JalviLin/JalviLinReports.mdb")), cmd As New SqliteCommand(sql, db)
            db.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' the database attachment becomes the reports database, each CRM folder a table
    ' of its items; the ODBC source names it; the cache files are written.
    <Fact>
    Public Sub MapBuildsTheReportsDatabaseAndTheCaches()
        Mailbox(F)
        Dim root As Outlook.MAPIFolder = F.Host.Application.Session.GetFolderFromID("FACCOUNTPROFILES000000000000000000000000").Parent
        Dim setupPost As Outlook.PostItem = root.Items.Add("IPM.Post.SalesOutlookSetup")
        setupPost.Subject = "Setup"
        setupPost.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText).Value = "Acme Inc"
        setupPost.Save()
        Dim window = Settings()
        Dim boxes = Answering(Sub() Click(window, "MapButton"), "OK")
        window.Close()
        setupPost.Delete()
        Assert.Contains("JalviLin", boxes)
        Assert.Equal(5000.0, CDbl(Query("SELECT TotalPurchase FROM Opportunities WHERE [Opportunity Name] = 'Acme renewal'")))
        Assert.StartsWith("Outlook 9.0;MAPILEVEL=", CStr(Query("SELECT Connect FROM MSysLinks WHERE Name = 'Opportunities'")))
        Assert.Equal(1L, Query("SELECT COUNT(*) FROM [Drop Downs]"))
        Dim odbc = AddInFixture.Key("SOFTWARE\\ODBC\\ODBC.INI\\JalviLinReports")
        Assert.EndsWith("JalviLin\JalviLinReports.mdb", CStr(odbc.GetValue("DBQ")))
        Dim cache = Path.Combine(F.Dir, "appdata/SalesOutlook")
        Assert.Contains("Phone Call=Phone Call", File.ReadAllText(Path.Combine(cache, "SOFolderDropDowns.ini")))
        Assert.Contains("[Accounts]", File.ReadAllText(Path.Combine(cache, "SOSystemFolder.ini")))
        Assert.Contains("[Opportunities]", File.ReadAllText(Path.Combine(cache, "SalesOutlookViews.ini")))
        Dim setup = File.ReadAllText(Path.Combine(cache, "SOSetup.ini"))
        Assert.Contains("[SalesOutlookSetup Form]", setup)
        Assert.Contains("Account Name=Acme Inc", setup)
    End Sub

    ' The column set map writes for Jet (schema.ini): custom fields by name with their Jet types,
    ' "-MEMO" names as Memo, names over 32 characters left out, the folder's ID kept.
    <Fact>
    Public Sub SchemaIniTypesTheCustomFields()
        Mailbox(F)
        Dim window = Settings()
        Answering(Sub() Click(window, "MapButton"), "OK")
        window.Close()
        Dim schema = File.ReadAllLines(Path.Combine(F.Dir, "appdata/Microsoft/Access/schema.ini"))
        Dim section = schema.SkipWhile(Function(l) l <> "[1 - 1033 - Outlook - Opportunities]").Skip(1).TakeWhile(Function(l) Not l.StartsWith("[")).ToList()
        Assert.Contains("IdBytes=FACCOPPORTUNITIES00000000000000000000000", section)
        Assert.Contains(section, Function(l) l.TrimEnd().EndsWith("=""TotalPurchase"" Float"))
        Assert.Contains(section, Function(l) l.TrimEnd().EndsWith("=""Expected Close Date"" DateTime"))
        Assert.Contains(section, Function(l) l.TrimEnd().EndsWith("=""Opportunity Name"" Char Width 510"))
        Assert.Contains(section, Function(l) l.TrimEnd().EndsWith("=""Quoted"" Bit"))
        Assert.Contains(section, Function(l) l.TrimEnd().EndsWith("=""Next Steps-Memo"" Memo"))
        Assert.DoesNotContain(section, Function(l) l.Contains("Longer Than"))
    End Sub

    ' A second folder of one name (the mailbox has "NS Transactions" in Account Profiles and at the
    ' top) shares its section in schema.ini, with one set of keys, and a contact folder names its
    ' BODY column once (the common columns carry it): Jet refuses a column set that names a column
    ' twice.
    <Fact>
    Public Sub SchemaIniNamesEachFolderAndColumnOnce()
        Mailbox(F)
        Dim window = Settings()
        Answering(Sub() Click(window, "MapButton"), "OK")
        window.Close()
        Dim schema = File.ReadAllLines(Path.Combine(F.Dir, "appdata/Microsoft/Access/schema.ini"))
        Dim section = Function(name As String) schema.SkipWhile(Function(l) l <> "[1 - 1033 - Outlook - " & name & "]").Skip(1).TakeWhile(Function(l) Not l.StartsWith("[")).ToList()
        Assert.Single(schema, Function(l) l = "[1 - 1033 - Outlook - NS Transactions]")
        Assert.Single(section("NS Transactions"), Function(l) l.StartsWith("IdSize="))
        Assert.Single(section("Account Contacts"), Function(l) l.Contains("=BODY Memo"))
    End Sub
End Class
