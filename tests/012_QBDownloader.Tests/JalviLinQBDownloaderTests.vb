Imports System.IO
Imports System.Xml.Linq
Imports Xunit

' The jobs of JalviLinQBDownloader.exe (012), each from the program's start (see ProgramRun).
Public Class JalviLinQBDownloaderTests
    Inherits ProgramRun

    Public Sub New()
        MyBase.New("JalviLinQBDownloader.exe", "JalviLinQB")
    End Sub

    ' Process (after its warning): the tables are emptied, then hold the active customers whose name
    ' contains "Northwind Traders", their invoices with the lines and each customer's sales receipts.
    <Fact>
    Public Sub FullCopyReplacesTheTablesWithTheFilteredCustomerAndItsTransactions()
        Sql("INSERT INTO QBAccounts (ListID) VALUES ('old'); INSERT INTO QBInvoices (TxnID) VALUES ('old')")
        RunProgram("", "click Process", "press OK", "press OK", "kill $P")
        Assert.Equal({"80000002-1700000002|NW-7|Northwind Traders|400 Market St|Northwind Traders Ltd"},
                     Sql("SELECT ListID, AccountNumber, FullName, BillAddressAddr2, [Account Name] FROM QBAccounts"))
        Assert.Equal({"2001|Invoice|330", "6001|Sales Receipt|44"}, Sql("SELECT RefNumber, TxnType, [Invoice Total] FROM QBInvoices ORDER BY RefNumber"))
        Assert.Equal({"2001|2A-L1|Tea:Chai|18.0|0", "2001|2A-L2|Condiments:Syrup|10.0|1"},
                     Sql("SELECT RefNumber, TxnLineID, InvoiceLineItemRefFullName, InvoiceLineRate, InvoiceLineSeqNo FROM QBInvoiceLineitems ORDER BY rowid"))
    End Sub

    ' Process: an invoice whose number is part of another's (200 in 2001) gets its own lines.
    <Fact>
    Public Sub FullCopyStoresEachInvoicesOwnLines()
        Dim company = XElement.Load(Path.Combine(Dir, "company.xml"))
        company.Add(XElement.Parse("<InvoiceRet><TxnID>2B-1700000021</TxnID><CustomerRef><ListID>80000002-1700000002</ListID><FullName>Northwind Traders</FullName></CustomerRef>" &
            "<TxnDate>2026-11-11</TxnDate><RefNumber>200</RefNumber><Subtotal>30.00</Subtotal><SalesTaxTotal>0.00</SalesTaxTotal>" &
            "<InvoiceLineRet><TxnLineID>2B-L1</TxnLineID><ItemRef><ListID>I-NAIL</ListID><FullName>Nails</FullName></ItemRef><Amount>30.00</Amount><SalesTaxCodeRef><ListID>NON</ListID><FullName>Non</FullName></SalesTaxCodeRef></InvoiceLineRet></InvoiceRet>"))
        company.Save(Path.Combine(Dir, "company.xml"))
        RunProgram("", "click Process", "press OK", "press OK", "kill $P")
        Assert.Equal({"200|2B-L1|Nails"}, Sql("SELECT RefNumber, TxnLineID, InvoiceLineItemRefFullName FROM QBInvoiceLineitems WHERE RefNumber = '200'"))
    End Sub

    ' Run Timer: each tick copies the invoices changed in the last 30 days, replacing their rows.
    <Fact>
    Public Sub TimerSyncCopiesTheInvoicesOfTheLast30Days()
        RunProgram("", StartTimer)
        Assert.Equal({"1001", "2001", "3001"}, Sql("SELECT RefNumber FROM QBInvoices ORDER BY RefNumber"))
        Assert.Equal(6, Sql("SELECT TxnLineID FROM QBInvoiceLineitems").Length)
    End Sub

    ' JalviLinQBDownloader.exe days: copies the invoices changed in the last days days without a
    ' window and ends.
    <Fact>
    Public Sub CommandLineCopiesTheChangedInvoicesAndEnds()
        Assert.True(RunProgram("90"))
        Assert.Equal({"1001|472.5", "1002|84", "2001|330", "3001|50"}, Sql("SELECT RefNumber, [Invoice Total] FROM QBInvoices ORDER BY RefNumber"))
    End Sub

    ' Exit says so and ends the program.
    <Fact>
    Public Sub ExitEndsTheProgram()
        Assert.True(RunProgram("", "click Exit", "press OK"))
    End Sub
End Class
