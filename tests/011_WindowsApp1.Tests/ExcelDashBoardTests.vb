Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

' The report job of ExcelDashBoard.exe, through Form1 as the program runs it, on a mailbox whose
' Reports folder holds one workbook with an ODBC connection.
Public Class ExcelDashBoardTests
    Private Shared ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t011-" & Guid.NewGuid().ToString("N"))

    Shared Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"))
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "store.xml"))
        Dim workbook As New MemoryStream()
        Using zip As New ZipArchive(workbook, ZipArchiveMode.Create, True)
            Using w As New StreamWriter(zip.CreateEntry("xl/connections.xml").Open())
                w.Write("<connections xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><connection id=""1"" name=""Opps"" type=""1"">" &
                        "<dbPr connection=""DSN=SalesOutlookReports;DBQ=C:\Users\bob\AppData\Roaming\SalesOutlook\SalesOutlookReports.mdb"" " &
                        "command=""SELECT * FROM `C:\Users\bob\AppData\Roaming\SalesOutlook\SalesOutlookReports`.Opps WHERE AccountID='MyID' AND OppID='MyID1'""/></connection></connections>")
            End Using
        End Using
        Dim store = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "crm-store.xml"))
        store = store.Replace("name=""Reports"" class=""IPF.Post"" />", "name=""Reports"" class=""IPF.Post""><item kind=""DocumentItem""><p n=""Subject"" t=""String"">Opp Report.xlsx</p>" &
                              "<a n=""Opp Report.xlsx"">" & Convert.ToBase64String(workbook.ToArray()) & "</a></item></folder>")
        File.WriteAllText(Path.Combine(Dir, "store.xml"), store)
    End Sub

    ' the CRM folder of the mailbox, where the program looks for it
    Public Sub New()
        Dim key = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")
        key.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        key.SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001")
        key.Flush() ' on disk for the program the test starts (Mono writes keys later)
    End Sub

    ' the form with the command line "Opp~Report.xlsx A1 O2" in place of the test host's
    Private Shared Function Run(report As String, id As String, id1 As String) As Excel.Application
        Dim form As New WindowsApp1.Form1()
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(WindowsApp1.Form1).GetField("ReportName", flags).SetValue(form, report)
        GetType(WindowsApp1.Form1).GetField("id", flags).SetValue(form, id)
        GetType(WindowsApp1.Form1).GetField("id1", flags).SetValue(form, id1)
        Application.Run(form)
        Return CType(GetType(WindowsApp1.Form1).GetField("_excApp", flags).GetValue(form), Excel.Application)
    End Function

    <Fact>
    Public Sub OpensTheReportWithLocalConnectionAndIds()
        Dim excel = Run("Opp Report.xlsx", "A1", "O2")
        Dim repdir = Dir & "\SalesOutlook"
        Assert.True(File.Exists(Path.Combine(Dir, "SalesOutlook", "Opp Report.xlsx")))
        Dim c = excel.ActiveWorkbook.Connections(1).ODBCConnection
        Assert.Equal("ODBC;DSN=SalesOutlookReports;DBQ=" & repdir & "\SalesOutlookReports.mdb;DriverId=25;FIL=MS Access;MaxBufferSize=2048;PageTimeout=5", c.Connection)
        Assert.Equal("SELECT * FROM `" & repdir & "\SalesOutlookReports`.Opps WHERE AccountID='A1' AND OppID='O2'", c.CommandText)
        Assert.Equal(1, excel.ActiveWorkbook.Refreshed)
        ' ended here, Excel hands the report to no viewer when the test process ends
        excel.Quit()
    End Sub

    ' The program ends; Excel, its own program, keeps the report on screen until the user closes it.
    <Fact>
    Public Sub ReportStaysOnScreenAfterTheProgramEnds()
        Dim start As New ProcessStartInfo("mono", """" & GetType(WindowsApp1.Form1).Assembly.Location & """ Opp~Report.xlsx A1") With {.UseShellExecute = False}
        start.EnvironmentVariables("TMPDIR") = Dir
        start.EnvironmentVariables("XMODIFIERS") = "@im=ibus" ' an input method that is not running: Mono writes a note to the console
        Using program = Process.Start(start)
            Assert.True(program.WaitForExit(30000))
        End Using
        Process.Start("bash", "-c ""w=" & Dialogs.FindScript("^Excel$", 60) & """").WaitForExit()
        Dim viewers = Process.GetProcesses().Select(Function(p) New With {p, .Command = If(File.Exists("/proc/" & p.Id & "/cmdline"), File.ReadAllText("/proc/" & p.Id & "/cmdline"), "")}).Where(Function(v) v.Command.Contains(Dir)).ToList()
        viewers.ForEach(Sub(v) v.p.Kill())
        Assert.Contains("Microsoft.Office.Interop.Excel.exe" & vbNullChar & Path.Combine(Dir, "excel-"), viewers.Single().Command)
    End Sub

    ' A report that the Reports folder lacks: the program says so and ends, opening nothing.
    <Fact>
    Public Sub MissingReportShowsItsMessageAndEnds()
        Dim start As New ProcessStartInfo("mono", """" & GetType(WindowsApp1.Form1).Assembly.Location & """ Missing.xlsx") With {.UseShellExecute = False}
        Using program = Process.Start(start), xdo = Dialogs.Press("OK")
            Try
                Assert.True(xdo.WaitForExit(60000) AndAlso xdo.ExitCode = 0, "OK not pressed")
                Assert.True(program.WaitForExit(15000))
            Finally
                If Not program.HasExited Then program.Kill()
            End Try
        End Using
        Assert.False(File.Exists(Path.Combine(Dir, "SalesOutlook", "Missing.xlsx")))
    End Sub
End Class
