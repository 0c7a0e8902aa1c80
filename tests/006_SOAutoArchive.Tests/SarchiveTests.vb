Imports System.IO
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The archiver as the add-in starts it (Sarchive.exe, no arguments) over a mailbox whose Notes
' hold notes of three years; the archive folder is Notes History, named by the System Folder item.
Public Class SarchiveTests
    Private Const Store = "CRMSTORE0000000000000000000000000001"
    Private Const Accounts = "FACCOUNTPROFILES000000000000000000000000"
    Private Const NotesHistory = "FACCNOTESHISTORY000000000000000000000000"

    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t006-" & Guid.NewGuid().ToString("N"))

    Shared Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "store.xml"))
    End Sub

    ' a fresh mailbox for one run, and the options the archiver reads; returns the log's path
    Private Shared Function Prepare(onOff As String, keep As Integer, limit As Integer) As String
        File.Copy(Path.Combine(AppContext.BaseDirectory, "crm-store.xml"), Path.Combine(Dir, "store.xml"), True)
        Dim app As New Outlook.Application
        Dim profile = app.Session.GetFolderFromID(Accounts, Store)
        profile.Folders.Add("Notes 2024")
        For Each d In {#3/1/2023#, #6/1/2023#, #1/10/2024#, #2/10/2024#, #5/5/2025#}
            Dim note As Outlook.PostItem = profile.Folders("Notes").Items.Add("IPM.Post")
            note.Subject = "Note " & d.ToString("yyyy-MM")
            note.ReceivedTime = d
            note.Save()
        Next
        Dim pointer As Outlook.PostItem = profile.Parent.Folders("System Folder").Items.Add("IPM.Post")
        pointer.Subject = "Notes History"
        pointer.UserProperties.Add("EntryID", Outlook.OlUserPropertyType.olText).Value = NotesHistory
        pointer.UserProperties.Add("StoreID", Outlook.OlUserPropertyType.olText).Value = Store
        pointer.Save()
        Dim key = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")
        key.SetValue("AccountProfileFolderID", Accounts)
        key.SetValue("SalesOutlookStoreID", Store)
        key.SetValue("AutoNotesArchive", onOff)
        key.SetValue("ArchiveAmount", keep.ToString())
        key.SetValue("ArchiveLimit", limit.ToString())
        key.Flush()
        Return Path.Combine(Dir, "SalesOutlook", "AutoArchive.log")
    End Function

    Private Shared Function Subjects(folder As String) As String()
        Dim app As New Outlook.Application
        Dim f = app.Session.GetFolderFromID(Accounts, Store).Folders(folder)
        Return f.Items.Cast(Of Object)().Select(Function(i) CStr(i.Subject)).OrderBy(Function(s) s).ToArray()
    End Function

    ' Keep 1 of 5 notes, move at most 3: the three oldest go, 2024's into "Notes 2024", 2023's
    ' (no such folder) into Notes History. Runs through the program's 4-minute wait.
    <Fact>
    Public Sub ArchivesTheOldestNotesIntoYearFolders()
        Dim log = Prepare("1", 1, 3)
        Dim start As New ProcessStartInfo("mono", """" & GetType(SOAutoArchive.Class1).Assembly.Location & """") With {.UseShellExecute = False}
        Using program = Process.Start(start)
            Assert.True(program.WaitForExit(400000))
        End Using
        Assert.Equal({"Note 2024-02", "Note 2025-05"}, Subjects("Notes"))
        Assert.Equal({"Note 2024-01"}, Subjects("Notes 2024"))
        Assert.Equal({"Note 2023-03", "Note 2023-06"}, Subjects("Notes History"))
        Dim text = File.ReadAllText(log)
        Assert.Contains("Archive Quantity: 3", text)
        Assert.Contains("3 Archive Folder     Notes 2024 Note 2024-01", text)
        Assert.Contains("loop finished", text)
    End Sub

    ' Move 2: the first note handled (2023-06) has no year folder; both go to Notes History.
    <Fact>
    Public Sub FirstNoteWithoutYearFolderGoesToNotesHistory()
        Prepare("1", 1, 2)
        Dim start As New ProcessStartInfo("mono", """" & GetType(SOAutoArchive.Class1).Assembly.Location & """") With {.UseShellExecute = False}
        Using program = Process.Start(start)
            Assert.True(program.WaitForExit(400000))
        End Using
        Assert.Equal({"Note 2023-03", "Note 2023-06"}, Subjects("Notes History"))
    End Sub

    ' The batched form: keep 1 of 7 notes (two more of 2025), move at most 6. At each change of
    ' year the batch of the earlier year goes to that year's folder, then 2025-05 alone to Notes History.
    <Fact>
    Public Sub BatchedArchiveMovesEachYearIntoItsOwnFolder()
        Prepare("1", 1, 6)
        Dim notes = New Outlook.Application().Session.GetFolderFromID(Accounts, Store).Folders("Notes")
        For Each d In {#6/1/2025#, #7/1/2025#}
            Dim note As Outlook.PostItem = notes.Items.Add("IPM.Post")
            note.Subject = "Note " & d.ToString("yyyy-MM")
            note.ReceivedTime = d
            note.Save()
        Next
        ' in a domain of its own: Mono's registry would keep this run's view of the key for later tests
        Dim domain = AppDomain.CreateDomain("archive", Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.DoCallBack(Sub() Call New SOAutoArchive.Class1().AutoArchive())
        AppDomain.Unload(domain)
        Assert.Equal({"Note 2024-01", "Note 2024-02"}, Subjects("Notes 2024"))
        Assert.Equal({"Note 2023-03", "Note 2023-06", "Note 2025-05"}, Subjects("Notes History"))
    End Sub

    <Fact>
    Public Sub TurnedOffLogsItAndMovesNothing()
        Dim log = Prepare("0", 1, 3)
        Dim archiver As New SOAutoArchive.Class1
        archiver.AutoArchiveSingle()
        Assert.Contains("Auto Archive Process turned off.", File.ReadAllText(log))
        Assert.Equal(5, Subjects("Notes").Length)
    End Sub

    ' Outlook (the host, here this test's process) quits while the archiver waits: it ends too
    <Fact>
    Public Sub EndsWhenOutlookQuits()
        Dim log = Prepare("1", 1, 3)
        File.Delete(log)
        Dim host As New OfficeHost.Host()
        host.Start()
        Using program = Process.Start(New ProcessStartInfo("mono", """" & GetType(SOAutoArchive.Class1).Assembly.Location & """") With {.UseShellExecute = False})
            ' its log is made once its Outlook is
            Dim until = Date.Now.AddSeconds(30)
            While Not File.Exists(log) AndAlso Date.Now < until
                Threading.Thread.Sleep(100)
            End While
            host.Shutdown()
            Assert.True(program.WaitForExit(10000))
        End Using
        Assert.Equal(5, Subjects("Notes").Length)
    End Sub
End Class
