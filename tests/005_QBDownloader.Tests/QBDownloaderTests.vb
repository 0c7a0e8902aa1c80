Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Xunit

' The jobs of QBDownloader.exe (005), each from the program's start (see ProgramRun).
Public Class QBDownloaderTests
    Inherits ProgramRun

    Public Sub New()
        MyBase.New("QBDownloader.exe", "SalesOutlookQB")
    End Sub

    ' Process: the tables are emptied, then hold the active customers whose name contains
    ' "Harborview Trading Co", their invoices with the lines that name an item (lines inside a group
    ' carry the group's position) and each of their sales receipts once.
    <Fact>
    Public Sub FullCopyReplacesTheTablesWithTheFilteredCustomerAndItsTransactions()
        Sql("INSERT INTO QBAccounts (ListID) VALUES ('old'); INSERT INTO QBInvoices (TxnID) VALUES ('old')")
        RunProgram("", "click Process", "press OK", "kill $P")
        Assert.Equal({"80000001-1700000001|HV-100|Harborview Trading Co|12 Pier Road|Harborview Trading Company||dana@harborview.example"},
                     Sql("SELECT ListID, AccountNumber, FullName, BillAddressAddr2, [Account Name], [Account Manager], Email FROM QBAccounts"))
        Assert.Equal({"1001|Invoice|450|22.5|472.5", "1002|Invoice|80|4|84", "5001|Sales Receipt|60|3|63"},
                     Sql("SELECT RefNumber, TxnType, SubTotal, SalesTaxTotal, [Invoice Total] FROM QBInvoices ORDER BY RefNumber"))
        Assert.Equal({"1001|1A-L1|Rope:Mooring Line|2.0|150|0", "1001|1A-G1-1|Hardware:Cleat|4.0|100|2", "1001|1A-G1-2|Hardware:Fender|2.0|200|2", "1002|1B-L1|Buoy|1.0|80|0"},
                     Sql("SELECT RefNumber, TxnLineID, InvoiceLineItemRefFullName, InvoiceLineQuantity, InvoiceLineAmount, InvoiceLineSeqNo FROM QBInvoiceLineitems ORDER BY rowid"))
    End Sub

    ' Process: an invoice whose number is part of another's (100 in 1001) gets its own lines.
    <Fact>
    Public Sub FullCopyStoresEachInvoicesOwnLines()
        Dim company = XElement.Load(Path.Combine(Dir, "company.xml"))
        company.Add(XElement.Parse("<InvoiceRet><TxnID>1C-1700000012</TxnID><CustomerRef><ListID>80000001-1700000001</ListID><FullName>Harborview Trading Co</FullName></CustomerRef>" &
            "<TxnDate>2026-11-11</TxnDate><RefNumber>100</RefNumber><Subtotal>30.00</Subtotal><SalesTaxTotal>0.00</SalesTaxTotal>" &
            "<InvoiceLineRet><TxnLineID>1C-L1</TxnLineID><ItemRef><ListID>I-NAIL</ListID><FullName>Nails</FullName></ItemRef><Amount>30.00</Amount><SalesTaxCodeRef><ListID>NON</ListID><FullName>Non</FullName></SalesTaxCodeRef></InvoiceLineRet></InvoiceRet>"))
        company.Save(Path.Combine(Dir, "company.xml"))
        RunProgram("", "click Process", "press OK", "kill $P")
        Assert.Equal({"100|1C-L1|Nails"}, Sql("SELECT RefNumber, TxnLineID, InvoiceLineItemRefFullName FROM QBInvoiceLineitems WHERE RefNumber = '100'"))
    End Sub

    ' Without QuickBooks (no company file open) Process says so and leaves the tables alone.
    <Fact>
    Public Sub FullCopyWithoutQuickBooksLeavesTheTables()
        Sql("INSERT INTO QBAccounts (ListID) VALUES ('kept')")
        File.Delete(Path.Combine(Dir, "company.xml"))
        RunProgram("", "click Process", "press OK", "kill $P")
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
        RunProgram("", StartTimer)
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
        Assert.True(RunProgram("", "click Exit", "press OK"))
    End Sub
End Class
