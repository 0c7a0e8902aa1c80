' For each row of the QBAccounts table, asks QuickBooks through the given QBFC session for the
' sales receipts filtered to that row's FullName, parses the XML reply and adds one QBInvoices row
' per receipt. The caller must pass an open ADODB connection and a session manager with an open
' QuickBooks session. A single request object is cleared and reused for every account, and
' progress is shown through ProgressBar1 and Label1.
Imports ADODB
Imports Interop.QBFC15
Imports System.Diagnostics
Imports System.DateTime

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub ProcessSalesReceipts(ByVal dbcon As Connection, smgr As QBSessionManager, ByVal myData As Recordset)
        'Create Global Request Message
        Dim reqSet As IMsgSetRequest
        Dim req As IMsgSetRequest

        Dim response As IMsgSetResponse
        Dim XMLStr As Object
        Dim receipts As Object

        Dim docXML As Xml.XmlDocument
        Dim i As Object
        Dim n As Object

        Dim accounts As New Recordset
        ' From here on, a failing statement is skipped and execution carries on with the next one,
        ' so errors never stop the loop.
        On Error Resume Next
        'Build Global Request Message
        reqSet = smgr.CreateMsgSetRequest("US", 13, 0)
        req = smgr.CreateMsgSetRequest("US", 13, 0)

        Dim invoices As New Recordset
        ProgressBar1.Visible = True
        accounts.Open("QBAccounts", dbcon, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' On an empty table this call fails and is skipped; EOF is then already true, so the loop
        ' body never runs.
        accounts.MoveFirst()
        invoices.Open("QBInvoices", dbcon, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Label1.Text = "Writing All QuickBooks Sales Receipts..."
        Dim invoiceitems As New Recordset
        Dim myReq As ISalesReceiptQuery
        invoiceitems.Open("QBInvoiceLineitems", dbcon, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Do While Not accounts.EOF
            Debug.Print(accounts.Fields("FullName").Value)

            ' Clearing is needed because req is reused; without it each DoRequests would also
            ' resend every earlier account's query.
            req.ClearRequests()
            myReq = req.AppendSalesReceiptQueryRq()
            myReq.ORTxnQuery.TxnFilter.EntityFilter.OREntityFilter.FullNameList.Add(CStr(accounts.Fields("FullName").Value))


            response = Nothing
            XMLStr = ""
            response = smgr.DoRequests(req)

            XMLStr = response.ToXMLString()

            docXML = New Xml.XmlDocument()
            Dim itemCount As Object
            Dim refNumber As String

            docXML.LoadXml(XMLStr)

            ' The leading double slash finds SalesReceiptRet elements at any depth in the
            ' response.
            receipts = docXML.SelectNodes("//SalesReceiptRet")
            itemCount = receipts.count
            refNumber = ""
            For i = 0 To itemCount - 1
                ' Counts from one, so three receipts set the bar to 1, 2 and 3; the bar's maximum
                ' is not set here.
                ProgressBar1.Value = i + 1
                System.Windows.Forms.Application.DoEvents()

                With invoices
                    .AddNew()
                    ' Each child element's name picks the target column, and elements with names
                    ' not listed below are ignored.
                    For n = 0 To receipts.Item(i).childNodes.count - 1
                        Debug.Print(receipts.Item(i).childNodes(n).name)
                        Select Case receipts.Item(i).childNodes(n).name
                            Case "CustomerRef"
                                ' Relies on the ListID element coming before FullName inside
                                ' CustomerRef.
                                .Fields("CustomerRefListID").Value = receipts.Item(i).childNodes(n).childnodes(0).innertext
                                .Fields("CustomerRefFullName").Value = receipts.Item(i).childNodes(n).childnodes(1).innertext
                            Case "TxnID"
                                .Fields("TxnID").Value = receipts.Item(i).childNodes(n).innertext

                            Case "TxnDate"
                                .Fields("TxnDate").Value = receipts.Item(i).childNodes(n).innertext

                            Case "RefNumber"
                                .Fields("RefNumber").Value = receipts.Item(i).childNodes(n).innertext
                                refNumber = receipts.Item(i).childNodes(n).innertext
                            Case "Subtotal"
                                ' Val reads the leading numeric text, so "12.50" gives 12.5 and
                                ' text that does not start with a number gives 0.
                                .Fields("SubTotal").Value = Val(receipts.Item(i).childNodes(n).innertext) * 1
                            Case "SalesTaxTotal"
                                .Fields("SalesTaxTotal").Value = Val(receipts.Item(i).childNodes(n).innertext) * 1
                            Case "AppliedAmount"
                                .Fields("AppliedAmount").Value = Val(receipts.Item(i).childNodes(n).innertext) * 1
                            Case "BalanceRemaining"
                                .Fields("BalanceRemaining").Value = Val(receipts.Item(i).childNodes(n).innertext) * 1
                            Case "TotalAmount"
                                .Fields("Invoice Total").Value = Val(receipts.Item(i).childNodes(n).innertext) * 1
                        End Select

                    Next
                    .Fields("TxnType").Value = "Sales Receipt"
                    ' Replaces any TotalAmount value stored above, so SubTotal 100 plus
                    ' SalesTaxTotal 8.25 stores 108.25.
                    .Fields("Invoice Total").Value = .Fields("SubTotal").Value + .Fields("SalesTaxTotal").Value

                    .Update()
                    System.Windows.Forms.Application.DoEvents()
                End With




            Next
            ' Moves to the next account only after all of this account's receipts have been
            ' written.
            accounts.MoveNext()

            myReq = Nothing

        Loop
        accounts.Close()
        accounts = Nothing
        myReq = Nothing
        invoices.Close()

        invoices = Nothing
        invoiceitems.Close()
        invoiceitems = Nothing

    End Sub
End Class
