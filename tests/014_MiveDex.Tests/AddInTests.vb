Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The add-in as Outlook (OfficeHost) loads it, once per test process (its Globals hold one add-in),
' on the starter CRM mailbox with the CRM folder IDs and an alternate inbox in the registry; Outlook's
' forms cache and a pending update check are there before it starts.
Public Class AddInFixture
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t014-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Host As OfficeHost.Host
    Public ReadOnly AddIn As Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ' the keys as the add-in writes their paths
    Public Shared Function Key(path As String) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey(path)
    End Function

    Public Sub New()
        For Each d In {"appdata/SalesOutlook", "appdata/JalviLin", "local/Microsoft/FORMS/sub"}
            Directory.CreateDirectory(Path.Combine(Dir, d))
        Next
        File.WriteAllText(Path.Combine(Dir, "local/Microsoft/FORMS/frmcache.dat"), "cache")
        File.Copy("crm-store.xml", Path.Combine(Dir, "store.xml"))
        Environment.SetEnvironmentVariable("APPDATA", Path.Combine(Dir, "appdata"))
        Environment.SetEnvironmentVariable("LOCALAPPDATA", Path.Combine(Dir, "local"))
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "store.xml"))
        Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        Key("SOFTWARE\\SalesOutlook").SetValue("CheckForUpdates", "1")
        Host = New OfficeHost.Host()
        ' the alternate inbox picked in the settings window
        Dim alternate = Host.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Folders.Add("Sales Inbox")
        Key("SOFTWARE\\JalviLin").SetValue("DefaultInboxEntryID", alternate.EntryID)
        Key("SOFTWARE\\JalviLin").SetValue("DefaultInboxStoreID", alternate.StoreID)
        AddIn = CType(Host.Load("MiveDex.dll"), Microsoft.Office.Tools.Outlook.OutlookAddInBase)
        Host.Start()
        Host.Window.Show()
    End Sub

    ' a private member of the add-in (what its WithEvents handlers listen to, the splash form it made)
    Public Function Field(name As String) As Object
        Dim flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim withEventsField = AddIn.GetType().GetProperty(name, flags)
        If withEventsField IsNot Nothing Then Return withEventsField.GetValue(AddIn)
        Return AddIn.GetType().GetField(name, flags).GetValue(AddIn)
    End Function
End Class

' Globals holds one add-in per process: every test class of this part shares the one fixture.
<CollectionDefinition("AddIn")>
Public Class AddInCollection
    Implements ICollectionFixture(Of AddInFixture)
End Class

<Collection("AddIn")>
Public Class AddInTests
    Private ReadOnly F As AddInFixture

    Public Sub New(fixture As AddInFixture)
        F = fixture
    End Sub

    ' start-up cleared Outlook's forms cache; the update check found no network and offered
    ' nothing.
    <Fact>
    Public Sub StartupClearsFormsCacheAndOffersNoUpdateWithoutNetwork()
        Assert.False(Directory.Exists(Path.Combine(F.Dir, "local/Microsoft/FORMS")))
        Assert.False(File.Exists(Path.Combine(F.Dir, "appdata/SalesOutlook/SalesOutlookVersion.txt")))
        Assert.Empty(Application.OpenForms.OfType(Of MiveDex.JalviLinUpdate)())
    End Sub

    ' the update window shows the installed version and the one start-up fetched; "Do Not
    ' Show Again" switches start-up's check off.
    <Fact>
    Public Sub UpdateWindowShowsTheVersionsAndDoNotShowAgainStopsTheCheck()
        Dim fetched = Path.Combine(F.Dir, "appdata/SalesOutlook/SalesOutlookVersion.txt")
        AddInFixture.Key("SOFTWARE\\SalesOutlook").SetValue("SalesOutlook Version", "8.1")
        File.WriteAllText(fetched, "8.2")
        Dim window As New MiveDex.JalviLinUpdate()
        window.Show()
        Try
            Assert.Equal("8.1", window.Controls.Find("CurrentVersion", True).Single().Text)
            Assert.Equal("8.2", window.Controls.Find("NewVersion", True).Single().Text)
            CType(window.Controls.Find("DoNotSHowUpdate", True).Single(), CheckBox).Checked = True
            Assert.Equal("0", AddInFixture.Key("SOFTWARE\\SalesOutlook").GetValue("CheckForUpdates"))
        Finally
            window.Close()
            File.Delete(fetched)
        End Try
    End Sub

    ' Start-up hooked Account Contacts (from the registry IDs): a contact saved there reaches
    ' goAccountContacts_ItemAdd, which files it as an Account Contact and logs it.
    <Fact>
    Public Sub ItemAddInAccountContactsReachesItsHandler()
        Dim contact As Outlook.ContactItem = F.Host.Application.Session.GetFolderFromID("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact")
        contact.FullName = "Ann Smith"
        contact.Save()
        Assert.Equal("IPM.Contact.Account Contact", contact.MessageClass)
        Assert.Contains("Account Contact created", File.ReadAllText(Path.Combine(F.Dir, "appdata/SalesOutlook/SalesOutlook-ContactSync.log")))
        Assert.NotNull(F.Field("goInbox"))
        Assert.NotNull(F.Field("goTasks"))
        Assert.NotNull(F.Field("inspectors"))
        Assert.NotNull(F.Field("CurrentExplorer"))
    End Sub

    ' the explorer shows the CRM tab; an open mail shows the mail tab instead.
    <Fact>
    Public Sub TabsFollowTheActiveWindow()
        Dim visible = Function(id As String) F.Host.Window.Controls.Find(id, True).Single().Visible
        F.Host.RefreshVisibility()
        Assert.True(visible("AccountProfiles"))
        Assert.False(visible("CreateNoteItem"))
        Dim mail As Outlook.MailItem = F.Host.Application.CreateItem(Outlook.OlItemType.olMailItem)
        mail.Subject = "Quote"
        mail.Display()
        Try
            F.Host.RefreshVisibility()
            Assert.True(visible("CreateNoteItem"))
            Assert.False(visible("AccountProfiles"))
            Assert.False(visible("ConvertTaskToJalviLin"))
        Finally
            CType(mail.GetInspector, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
        End Try
    End Sub

    ' the splash form's start-up timer starts the programs its switches ask for, from
    ' %ProgramFiles(x86)%\JalviLin.
    <Fact>
    Public Sub SplashStartsTheProgramsItsSwitchesAskFor()
        Dim pf = Path.Combine(F.Dir, "pf")
        Dim log = Path.Combine(F.Dir, "launched.txt")
        For Each program In {"JalviLin/Sarchive.exe", "JalviLin/JalviLinUtility.exe", "JalviLin/JalviLinCRM.exe", "JalviLin/JalviLin NetSuite/JalviLin.exe"}
            Dim file = Path.Combine(pf, program)
            Directory.CreateDirectory(Path.GetDirectoryName(file))
            IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo """ & Path.GetFileName(file) & " $*"" >> '" & log & "'" & vbLf)
            Process.Start("chmod", "+x '" & file & "'").WaitForExit()
        Next
        Environment.SetEnvironmentVariable("ProgramFiles(x86)", pf)
        Dim JalviLin = AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim NetSuite = AddInFixture.Key("SOFTWARE\\JalviLin\\NetSuite")
        Try
            Options("AutoNotesArchive", "1", "AutoFileAtStartup", "1", "LoadCRMAtStartup", "1")
            JalviLin.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
            NetSuite.SetValue("NetSuiteCompanyID", "TSTDRV1")
            Dim splash = F.Field("SplashScreen")
            splash.GetType().GetMethod("Timer1_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(splash, {Nothing, EventArgs.Empty})
            Dim lines As String() = {}
            For i = 1 To 100
                If File.Exists(log) Then lines = File.ReadAllLines(log)
                If lines.Length >= 4 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal({"JalviLin.exe ", "JalviLinCRM.exe NoSplash", "JalviLinUtility.exe FileInbox", "Sarchive.exe "}, lines.OrderBy(Function(l) l).ToArray())
        Finally
            Options("AutoNotesArchive", "0", "AutoFileAtStartup", "0", "LoadCRMAtStartup", "0")
            NetSuite.SetValue("NetSuiteCompanyID", "")
        End Try
    End Sub

    ' at shutdown the add-in ends the CRM helper programs still running.
    <Fact>
    Public Sub ShutdownEndsTheHelperPrograms()
        Dim copy = Path.Combine(F.Dir, "JalviLinCRM")
        File.Copy("/bin/sleep", copy)
        Process.Start("chmod", "+x '" & copy & "'").WaitForExit()
        Using helper = Process.Start(copy, "60")
            Threading.Thread.Sleep(300)
            F.AddIn.GetType().GetMethod("OnShutdown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F.AddIn, Nothing)
            Assert.True(helper.WaitForExit(5000))
        End Using
    End Sub

    ' with Mark Sent Items on (under the JalviLin options, beside AutoFileSentEmails) the
    ' start-up timer hooks the Sent Items.
    <Fact>
    Public Sub SplashHooksSentItemsWhenMarkSentItemsIsOn()
        Dim JalviLin = AddInFixture.Key("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Try
            JalviLin.SetValue("AutoFileSentEmails", "1")
            JalviLin.SetValue("MarkSentItems", "1")
            Dim splash = F.Field("SplashScreen")
            splash.GetType().GetMethod("Timer1_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(splash, {Nothing, EventArgs.Empty})
            Assert.NotNull(F.Field("goSentItems"))
        Finally
            JalviLin.SetValue("AutoFileSentEmails", "0")
            JalviLin.SetValue("MarkSentItems", "0")
        End Try
    End Sub
End Class
