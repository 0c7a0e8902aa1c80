' Downloads QuickBooks sales receipts into the QBInvoices table through QBFC and ADO.
' ProcessSalesReceipts walks the QBAccounts rows and sends one sales-receipt query per account,
' filtered by that account's FullName. It parses each response as XML and adds one QBInvoices row
' per SalesReceiptRet element, tagged "Sales Receipt". The caller supplies an open ADO connection
' and a session manager whose QuickBooks session can already run DoRequests; myData is not read.
Imports QBFC14Lib
Imports ADODB
Imports System.Xml

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Sub ProcessSalesReceipts(ByVal dbcon As Connection, ByVal smgr As QBFC14Lib.QBSessionManager, ByVal myData As Recordset)
        Dim req As QBFC14Lib.IMsgSetRequest
        Dim resp As QBFC14Lib.IMsgSetResponse
        Dim reqSet As QBFC14Lib.IMsgSetRequest
        Dim squResp, receipts, receiptCount As Object
        Dim rsCUST As New Recordset
        ' A runtime error makes execution continue with the next statement, so a failed query or a
        ' missing field does not stop the loop.
        On Error Resume Next
        ' The arguments name the US edition and qbXML version 13.0.
        reqSet = smgr.CreateMsgSetRequest("US", 13, 0)
        req = smgr.CreateMsgSetRequest("US", 13, 0)
        Dim invoices As New Recordset
        ProgressBar1.Visible = True
        rsCUST.Open("QBAccounts", dbcon, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        rsCUST.MoveFirst()
        invoices.Open("QBInvoices", dbcon, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Label1.Text = "Writing All QuickBooks Sales Receipts..."
        Dim myReq As QBFC14Lib.ISalesReceiptQuery
        Dim invoiceitems As Recordset
        invoiceitems = New Recordset
        invoiceitems.Open("QBInvoiceLineitems", dbcon, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim xmlTR As XmlDocument, refNumber As String
        Dim n As Object
        Dim j As Object
        While rsCUST.EOF = False
            Debug.Print(rsCUST.Fields("FullName").Value)
            ' The same request set is reused for each account, so clearing it keeps each query
            ' from piling up with the earlier ones.
            req.ClearRequests()
            myReq = req.AppendSalesReceiptQueryRq
            ' Each query returns only the receipts whose customer matches the current account's
            ' FullName.
            myReq.ORTxnQuery.TxnFilter.EntityFilter.OREntityFilter.FullNameList.Add(rsCUST.Fields("FullName").Value)
            resp = Nothing
            squResp = ""
            resp = smgr.DoRequests(req)
            squResp = resp.ToXMLString
            xmlTR = New XmlDocument
            xmlTR.LoadXml(squResp)
            ' The "//" path picks up SalesReceiptRet elements at any depth in the response.
            receipts = xmlTR.SelectNodes("//SalesReceiptRet")
            receiptCount = receipts.count
            refNumber = ""
            For n = 0 To receiptCount - 1
                ProgressBar1.Value = n + 1
                ' Lets the form repaint the progress bar between rows.
                System.Windows.Forms.Application.DoEvents()
                With invoices
                    ' Starts a new row that stays pending until Update commits it.
                    .AddNew()
                    For j = 0 To receipts.Item(n).childNodes.count - 1
                        Debug.Print(receipts.Item(n).childNodes(j).name)
                        Select Case receipts.Item(n).childNodes(j).name
                            Case "CustomerRef"
                                ' ListID and FullName are read by position, taking the first and
                                ' second children of CustomerRef.
                                .Fields("CustomerRefListID").Value = receipts.Item(n).childNodes(j).childnodes(0).innertext
                                .Fields("CustomerRefFullName").Value = receipts.Item(n).childNodes(j).childnodes(1).innertext
                            Case "TxnID"
                                .Fields("TxnID").Value = receipts.Item(n).childNodes(j).innertext
                            Case "TxnDate"
                                .Fields("TxnDate").Value = receipts.Item(n).childNodes(j).innertext
                            Case "RefNumber"
                                .Fields("RefNumber").Value = receipts.Item(n).childNodes(j).innertext
                                refNumber = receipts.Item(n).childNodes(j).innertext
                            Case "Subtotal"
                                ' Val reads the leading numeric text, so "12.50" gives 12.5 and
                                ' non-numeric text gives 0.
                                .Fields("SubTotal").Value = Val(receipts.Item(n).childNodes(j).innertext) * 1
                            Case "SalesTaxTotal"
                                .Fields("SalesTaxTotal").Value = Val(receipts.Item(n).childNodes(j).innertext) * 1
                            Case "AppliedAmount"
                                .Fields("AppliedAmount").Value = Val(receipts.Item(n).childNodes(j).innertext) * 1
                            Case "BalanceRemaining"
                                .Fields("BalanceRemaining").Value = Val(receipts.Item(n).childNodes(j).innertext) * 1
                            Case "TotalAmount"
                                .Fields("Invoice Total").Value = Val(receipts.Item(n).childNodes(j).innertext) * 1
                        End Select
                    Next
                    .Fields("TxnType").Value = "Sales Receipt"
                    ' Invoice Total is recomputed from the stored parts, so SubTotal 100 and
                    ' SalesTaxTotal 8.25 give 108.25 in place of the TotalAmount value.
                    .Fields("Invoice Total").Value = .Fields("SubTotal").Value + .Fields("SalesTaxTotal").Value
                    .Update()
                    System.Windows.Forms.Application.DoEvents()
                End With
            Next
            ' Advancing here is what ends the While loop once EOF is reached.
            rsCUST.MoveNext()
            myReq = Nothing
        End While
        ' The opened recordsets are closed once every account has been processed.
        rsCUST.Close()
        rsCUST = Nothing
        myReq = Nothing
        invoices.Close()
        invoices = Nothing
        invoiceitems.Close()
        invoiceitems = Nothing
    End Sub
End Class
