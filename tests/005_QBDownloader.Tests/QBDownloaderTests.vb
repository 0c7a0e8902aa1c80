Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Xunit

' The jobs of QBDownloader.exe (005) on the starter company file (its transactions changed
' yesterday, invoice 1002 sixty days ago) and a fresh SalesOutlookQB database. Form1's constructor
' reads the command line and ends with End, so the program runs as its own process, on a display
' of its own, driven with xdotool (each control is a window named by its text under Mono).
Public Class QBDownloaderTests
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "t005-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Here As String = AppContext.BaseDirectory

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"))
        Sql(".read '" & Path.Combine(Here, "schema.sql") & "'")
        Dim company = XElement.Load(Path.Combine(Here, "company.xml"))
        For Each modified In company.Descendants("TimeModified")
            modified.Value = Now.AddDays(If(modified.Value.StartsWith("2026-11"), -1, -60)).ToString("s")
        Next
        company.Save(Path.Combine(Dir, "company.xml"))
    End Sub

    ' sqlite3 on the test's database; the rows as "a|b|c"
    Private Function Sql(command As String) As String()
        Dim psi As New ProcessStartInfo("sqlite3", """" & Path.Combine(Dir, "SalesOutlookQB.db") & """ """ & command & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim out = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return out.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    ' runs the program with the arguments and the xdotool steps ("click Text" clicks the control
    ' showing Text); says whether it ended by itself within 10 seconds after them
    Private Function RunProgram(args As String, ParamArray steps As String()) As Boolean
        Dim script As New Text.StringBuilder("mono '" & Path.Combine(Here, "QBDownloader.exe") & "' " & args & " &" & vbLf & "P=$!" & vbLf)
        For Each s In steps
            script.AppendLine(If(s.StartsWith("click "), "xdotool mousemove --window $(timeout 30 xdotool search --sync --name '^" & s.Substring(6) & "$' | head -1) 5 5 click 1; sleep 0.3", s))
        Next
        script.AppendLine("for i in $(seq 50); do kill -0 $P 2>/dev/null || { echo ENDED; exit; }; sleep 0.2; done; kill $P")
        File.WriteAllText(Path.Combine(Dir, "run.sh"), script.ToString())
        Dim psi As New ProcessStartInfo("xvfb-run", "-a bash '" & Path.Combine(Dir, "run.sh") & "'") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("APPDATA") = Dir
        psi.EnvironmentVariables("ADODB_DATA") = Dir
        psi.EnvironmentVariables("QBFC_COMPANY_FILE") = Path.Combine(Dir, "company.xml")
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim out = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(120000))
            Return out.Contains("ENDED")
        End Using
    End Function

    ' Process: the tables are emptied, then hold the active customers whose name contains
    ' "Harborview Trading Co", their invoices with the lines that name an item (lines inside a group
    ' carry the group's position) and each of their sales receipts once.
    <Fact>
    Public Sub FullCopyReplacesTheTablesWithTheFilteredCustomerAndItsTransactions()
        Sql("INSERT INTO QBAccounts (ListID) VALUES ('old'); INSERT INTO QBInvoices (TxnID) VALUES ('old')")
        RunProgram("", "click Process", "click OK", "kill $P")
        Assert.Equal({"80000001-1700000001|HV-100|Harborview Trading Co|12 Pier Road|Harborview Trading Company||dana@harborview.example"},
                     Sql("SELECT ListID, AccountNumber, FullName, BillAddressAddr2, [Account Name], [Account Manager], Email FROM QBAccounts"))
        Assert.Equal({"1001|Invoice|450|22.5|472.5", "1002|Invoice|80|4|84", "5001|Sales Receipt|63|3|66"},
                     Sql("SELECT RefNumber, TxnType, SubTotal, SalesTaxTotal, [Invoice Total] FROM QBInvoices ORDER BY RefNumber"))
        Assert.Equal({"1001|1A-L1|Rope:Mooring Line|2.0|150|0", "1001|1A-G1-1|Hardware:Cleat|4.0|100|2", "1001|1A-G1-2|Hardware:Fender|2.0|200|2", "1002|1B-L1|Buoy|1.0|80|0"},
                     Sql("SELECT RefNumber, TxnLineID, InvoiceLineItemRefFullName, InvoiceLineQuantity, InvoiceLineAmount, InvoiceLineSeqNo FROM QBInvoiceLineitems ORDER BY rowid"))
    End Sub

    ' Without QuickBooks (no company file open) Process says so and leaves the tables alone.
    <Fact>
    Public Sub FullCopyWithoutQuickBooksLeavesTheTables()
        Sql("INSERT INTO QBAccounts (ListID) VALUES ('kept')")
        File.Delete(Path.Combine(Dir, "company.xml"))
        RunProgram("", "click Process", "click OK", "kill $P")
        Assert.Equal({"kept"}, Sql("SELECT ListID FROM QBAccounts"))
    End Sub

    ' Settings saves its choices where Form1 reads them (%APPDATA%\SalesOutlook\QBSettings.ini).
    <Fact>
    Public Sub SettingsSavesTheChoicesForm1Reads()
        Environment.SetEnvironmentVariable("APPDATA", Dir)
        Dim settings As New Settings()
        Dim control = Function(name As String) GetType(Settings).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(settings)
        control("aSalesOrder").Checked = False
        control("Estimate").Checked = True
        settings.Show()
        control("Button4").PerformClick()
        Dim ini = Dir & "\SalesOutlook\QBSettings.ini"
        Assert.Equal("False", Form1.ReadINI(ini, "SyncItems", "SalesOrder"))
        Assert.Equal("True", Form1.ReadINI(ini, "SyncItems", "Invoice"))
        Assert.Equal("Estimate", Form1.ReadINI(ini, "CreateOpp", "Type"))
    End Sub

    ' Run Timer: each tick copies the sales orders changed in the last RunDays days (invoices when
    ' the settings turn sales orders off), replacing the rows held for them, however often it runs.
    <Fact>
    Public Sub TimerSyncCopiesTheRecentSalesOrders()
        RunProgram("", "click 1000000", "xdotool key --delay 30 End BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace 3 0 0",
                   "click Run Timer", "sleep 3", "kill $P")
        Assert.Equal({"8001|Sales Order|94.5"}, Sql("SELECT RefNumber, TxnType, [Invoice Total] FROM QBInvoices"))
        Assert.Equal({"8001|8A-L1|0"}, Sql("SELECT RefNumber, TxnLineID, InvoiceLineSeqNo FROM QBInvoiceLineitems"))
    End Sub

    ' QBDownloader.exe days type: copies the invoices changed in the last days days without a
    ' window and ends; a second run replaces them, and rows of other transactions stay.
    <Fact>
    Public Sub CommandLineCopiesTheChangedInvoicesAndEnds()
        Sql("INSERT INTO QBInvoices (TxnID, RefNumber) VALUES ('1B-1700000011', 'kept')")
        Assert.True(RunProgram("40 Invoice"))
        Assert.True(RunProgram("40 Invoice"))
        Assert.Equal({"1001|Harborview Trading Co|472.5", "2001|Northwind Traders|330", "3001|Acme Supply|50", "kept||"},
                     Sql("SELECT RefNumber, CustomerRefFullName, [Invoice Total] FROM QBInvoices ORDER BY RefNumber"))
        Assert.Equal({"1001|1A-L1|0", "1001|1A-G1-1|2", "1001|1A-G1-2|2", "2001|2A-L1|0", "2001|2A-L2|1", "3001|3A-L1|0"},
                     Sql("SELECT RefNumber, TxnLineID, InvoiceLineSeqNo FROM QBInvoiceLineitems ORDER BY RefNumber, rowid"))
    End Sub

    ' Exit says so and ends the program.
    <Fact>
    Public Sub ExitEndsTheProgram()
        Assert.True(RunProgram("", "click Exit", "click OK"))
    End Sub
End Class
