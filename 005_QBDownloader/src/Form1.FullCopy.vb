' Downloads customers and invoices from the QuickBooks desktop company file that is open and
' rewrites three local SQL Server tables with them, replacing their contents on every run.
' GetAccountsSQL opens a QBFC session, empties the account, invoice and invoice-line tables, then
' sends a customer query and walks its XML response element by element into QBAccounts rows. It
' then sends an invoice query and writes one QBInvoices row per InvoiceRet. For each such row it
' sends a second query by TxnID that returns the invoice's lines, which become QBInvoiceLineitems
' rows carrying copies of the invoice header. The shared ADO connection, QuickBooks session and
' invoice recordset are passed to ProcessSalesReceipts before everything is closed and the elapsed
' time is shown.
Imports ADODB
Imports System.Xml
Imports QBFC14Lib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the whole download on the UI thread. Progress is reported through Label1 and
    ''' ProgressBar1, and DoEvents calls keep the form repainting between records.
    ''' </summary>
    Private Sub GetAccountsSQL()
        ' Every failing statement from here on is skipped, and execution continues with the next
        ' one. Err.Number keeps the last error until it is cleared, and the check below relies on
        ' that to detect a failed session. Err is never cleared, so errors raised later in the
        ' download do not stop it and are not reported.
        On Error Resume Next

        Dim oSessionManager As QBFC14Lib.QBSessionManager

        Dim oCustomerQuery As QBFC14Lib.ICustomerQuery
        Dim oInvoiceQuery As QBFC14Lib.IInvoiceQuery

        Dim oResponseXMLDoc As XmlDocument
        Dim oCustomerNodeList, Node, NodeProperty, BNode

        Dim oInvoiceNodeList
        Dim xmlMsg As Object

        Dim treeresult As String
        Dim xListID, xEditSequence, xTimeCreated, xTimeModified, xFullName, xCUSTNAME, xFirstName, xLastName, xEmail, XWebsite As String
        Dim xBillAddressAddr1, xBillAddressAddr2, xBillAddressAddr3, xBillAddressAddrCity, xBillAddressState, xBillAddressPostalCode, xAcctCountry, xAcctNote, xPhone, XFax, xNodeName, xAccountNumber, xCompanyName As String
        ' Times the whole run for the closing message. Reset before Start makes sure the count
        ' begins at zero.
        Dim sw As New Stopwatch
        sw.Reset()
        sw.Start()

        Me.Cursor = Cursors.WaitCursor
        Label1.Text = "Attempting to Open a QuickBooks Session..."
        'Create the session Manager object
        oSessionManager = New QBFC14Lib.QBSessionManager
        ' Opens a local desktop connection. The second argument is the application name that
        ' QuickBooks associates with this connection.
        oSessionManager.OpenConnection2("", "SalesOutlook QuickBooks Synchronizer", ENConnectionType.ctLocalQBD)

        ' Call BeginSession to begin a QuickBooks session.
        oSessionManager.BeginSession("", ENOpenMode.omDontCare)
        Label1.Text = "QuickBooks Session Valid..."

        Dim CN As ADODB.Connection
        Dim requestMsgSet As IMsgSetRequest
        Dim oResponse As IMsgSetResponse
        Dim requestMsgSet2 As IMsgSetRequest
        Dim oRetXMLDoc As XmlDocument

        ' A failure while connecting or beginning the session leaves a nonzero Err.Number here. In
        ' that case only the message is shown, the database is not touched, and control falls
        ' through to the shared cleanup at the end.
        If Err.Number <> 0 Then

            Me.Cursor = Cursors.Default
            'QB is not open.
            MessageBox.Show("QuickBooks is NOT Currently Running or failed to load!", "SalesOutlook", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Label1.Text = "Removing All QuickBooks Accounts..."
            CN = New ADODB.Connection
            ' Uses SQL Server Native Client against the local default instance with Windows
            ' authentication. DataTypeCompatibility=80 makes newer SQL types appear as types ADO
            ' understands, and MARS lets the two open recordsets and these Execute calls share one
            ' connection.
            CN.ConnectionString = "Provider=SQLNCLI11;Server=(local);DATABASE=SalesOutlookQB;Integrated Security=SSPI;DataTypeCompatibility=80;MARS Connection=True"
            CN.Mode = ConnectModeEnum.adModeReadWrite

            CN.Open()
            ' All three tables are emptied before anything is fetched, so each run is a full
            ' replace rather than a merge. If a QuickBooks request later fails, the tables are
            ' simply left with whatever was written up to that point.
            CN.Execute("Delete from QBAccounts", , -1)
            Label1.Text = "Removing All QuickBooks Invoices..."
            CN.Execute("Delete from QBInvoices", , -1)
            Label1.Text = "Removing All QuickBooks Invoice Line Items..."
            CN.Execute("Delete from QBInvoiceLineitems", , -1)

            oResponseXMLDoc = New XmlDocument
            oRetXMLDoc = New XmlDocument

            'Create the message set request objects to hold our requests
            requestMsgSet = oSessionManager.CreateMsgSetRequest("US", 13, 0)
            ' Two separate request sets keep the customer query and the invoice query in separate
            ' round trips. requestMsgSet is later rebuilt once per invoice for the line-item
            ' queries.
            requestMsgSet2 = oSessionManager.CreateMsgSetRequest("US", 13, 0)

            Label1.Text = "Query All QuickBooks Accounts..."

            oCustomerQuery = requestMsgSet.AppendCustomerQueryRq
            ' Limits the download to active customers whose name contains the fixed string.
            ' Because the match is "contains", every active customer with that text anywhere in
            ' its name is returned.
            oCustomerQuery.ORCustomerListQuery.CustomerListFilter.ActiveStatus.SetValue(ENActiveStatus.asActiveOnly)
            oCustomerQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameFilter.Name.SetValue("Harborview Trading Co")
            oCustomerQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameFilter.MatchCriterion.SetValue(ENMatchCriterion.mcContains)

            ' Only the listed elements are returned in each CustomerRet, which keeps the response
            ' small. Cases below for elements not listed here, such as EditSequence or
            ' TimeCreated, stay empty unless QuickBooks sends them anyway.
            oCustomerQuery.IncludeRetElementList.Add("ListID")
            oCustomerQuery.IncludeRetElementList.Add("FullName")
            oCustomerQuery.IncludeRetElementList.Add("BillAddress")
            oCustomerQuery.IncludeRetElementList.Add("Phone")
            oCustomerQuery.IncludeRetElementList.Add("Fax")
            oCustomerQuery.IncludeRetElementList.Add("CompanyName")
            oCustomerQuery.IncludeRetElementList.Add("FirstName")
            oCustomerQuery.IncludeRetElementList.Add("LastName")
            oCustomerQuery.IncludeRetElementList.Add("Email")
            oCustomerQuery.IncludeRetElementList.Add("AdditionalContactRef")
            oCustomerQuery.IncludeRetElementList.Add("AccountNumber")


            ' Sends the request set to QuickBooks and blocks until the response arrives.
            oResponse = oSessionManager.DoRequests(requestMsgSet)

            ' The whole response is turned into qbXML text and parsed, so records are read through
            ' XPath and not through the QBFC objects. "//CustomerRet" finds every customer record
            ' at any depth. If there is an error or no match, the list is empty and the loop below
            ' does not run.
            xmlMsg = oResponse.ToXMLString()
            oResponseXMLDoc.LoadXml(xmlMsg)
            oCustomerNodeList = oResponseXMLDoc.SelectNodes("//CustomerRet")

            Dim xCount, xcntr1
            xCount = oCustomerNodeList.count
            ProgressBar1.Visible = True
            ' The maximum is set to the count, and Value is set to index + 1, so the last customer
            ' fills the bar exactly. With 0 customers the maximum is 0 and the loop from 0 to -1
            ' runs no passes.
            ProgressBar1.Maximum = xCount
            Dim rs As New ADODB.Recordset
            ' Opening the table by name with a dynamic cursor and optimistic locking lets AddNew
            ' and Update insert rows directly. rsL is opened now but only receives rows during the
            ' invoice phase.
            rs.Open("QBAccounts", CN, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, -1)

            Dim rsL As New ADODB.Recordset
            rsL.Open("QBInvoiceLineitems", CN, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, -1)

            For xcntr1 = 0 To xCount - 1


                ProgressBar1.Value = xcntr1 + 1
                ' Every field is reset for each customer, so an element missing on this customer
                ' gives "" and not the previous customer's value.
                xListID = ""
                xEditSequence = ""
                xTimeCreated = ""
                xTimeModified = ""
                xFullName = ""
                xCUSTNAME = ""
                xFirstName = ""
                xLastName = ""
                xEmail = ""
                XWebsite = ""
                xBillAddressAddr1 = ""
                xBillAddressAddr2 = ""
                xBillAddressAddr3 = ""
                xBillAddressAddrCity = ""
                xBillAddressState = ""
                xBillAddressPostalCode = ""
                xAcctCountry = ""
                xAcctNote = ""
                xPhone = ""
                XFax = ""
                xCompanyName = ""
                xAccountNumber = ""
                xNodeName = ""

                ' Dispatches on element name, so the order of child elements does not matter.
                ' Elements with no matching case are ignored.
                For NodeProperty = 0 To oCustomerNodeList.Item(xcntr1).childNodes.count - 1
                    Select Case oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).name
                        Case "AccountNumber"
                            xAccountNumber = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "ListID"
                            xListID = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText

                        Case "EditSequence"
                            xEditSequence = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "TimeCreated"
                            xTimeCreated = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText

                        Case "TimeModified"
                            xTimeModified = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "FullName"
                            xFullName = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "Name"
                            xCUSTNAME = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "CompanyName"
                            xCompanyName = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText

                        Case "FirstName"
                            xFirstName = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "LastName"
                            xLastName = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "Email"
                            xEmail = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "Phone"
                            xPhone = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "Fax"
                            XFax = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).innerText
                        Case "AdditionalContactRef"
                            ' Only a contact reference whose first child's text is "Website" is
                            ' used, and its second child's text becomes the website. When several
                            ' references qualify, the last one wins. The value reaches only the
                            ' debug text below and is not stored.
                            If oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childNodes(0).innerText = "Website" Then

                                XWebsite = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childNodes(1).innerText


                            End If
                        Case "BillAddress"
                            ' Walks the parts of the billing address. Children without a matching
                            ' case, such as Addr4 or Addr5, are dropped. Country and Note are
                            ' captured but never written to the table.
                            For BNode = 0 To oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes.count - 1
                                xNodeName = ""
                                ' A child with no name falls back to "", which matches no case and
                                ' is skipped.
                                If (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).name Is Nothing) = False Then
                                    xNodeName = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).name
                                Else
                                    xNodeName = ""
                                End If
                                Select Case xNodeName
                                    Case "Addr1"
                                        xBillAddressAddr1 = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xBillAddressAddr1 = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If

                                    Case "Addr2"
                                        xBillAddressAddr2 = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xBillAddressAddr2 = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If

                                    Case "Addr3"
                                        xBillAddressAddr3 = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xBillAddressAddr3 = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If

                                    Case "City"
                                        xBillAddressAddrCity = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xBillAddressAddrCity = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If


                                    Case "State"
                                        xBillAddressState = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xBillAddressState = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If
                                    Case "PostalCode"
                                        xBillAddressPostalCode = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xBillAddressPostalCode = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If
                                    Case "Country"
                                        xAcctCountry = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xAcctCountry = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If
                                    Case "Note"
                                        xAcctNote = ""
                                        If Not (oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode) Is Nothing) Then
                                            xAcctNote = oCustomerNodeList.Item(xcntr1).childNodes(NodeProperty).childnodes(BNode).innertext
                                        End If
                                End Select


                            Next BNode

                    End Select


                Next
                ' Builds a labelled multi-line dump of the parsed customer for Debug.Print only.
                ' None of it is written to the database.
                treeresult = ""
                treeresult = treeresult & "ListID      :" + xListID & vbCr &
                "FullName    :" + xFullName & vbCr &
                "BillAddress1:" + xBillAddressAddr1 & vbCr &
                "BillAddress2:" + xBillAddressAddr2 & vbCr &
                "BillAddress3:" + xBillAddressAddr3 & vbCr &
                "City        :" + xBillAddressAddrCity & vbCr &
                "State       :" + xBillAddressState & vbCr &
                "PostalCode  :" + xBillAddressPostalCode & vbCr &
                "Phone       :" + xPhone & vbCr &
                "Fax         :" + XFax & vbCr &
                "FirstName   :" + xFirstName & vbCr &
                "LastName    :" + xLastName & vbCr &
                "Email       :" + xEmail & vbCr &
                "Company     :" + xCompanyName & vbCr &
                "Website     :" + XWebsite & vbCr &
                "Account No. :" + xAccountNumber

                ' Shows which customer is being written. DoEvents then lets the label and progress
                ' bar repaint and lets the form handle input during a long run.
                Label1.Text = "Writing: " + xFullName + " - " + "(" + xBillAddressAddr1 + ")"
                System.Windows.Forms.Application.DoEvents()
                Debug.Print(treeresult)

                Dim xAddGuid As System.Guid = System.Guid.NewGuid
                With rs
                    .AddNew()
                    ' Trim removes leading and trailing spaces. Missing elements arrive as "", so
                    ' these columns get empty strings and not Null.
                    .Fields("ListID").Value = Trim(xListID)
                    .Fields("AccountNumber").Value = Trim(xAccountNumber)

                    .Fields("FullName").Value = Trim(xFullName)
                    .Fields("BillAddressAddr1").Value = Trim(xBillAddressAddr1)
                    .Fields("BillAddressAddr2").Value = Trim(xBillAddressAddr2)
                    .Fields("BillAddressAddr3").Value = Trim(xBillAddressAddr3)
                    .Fields("BillAddressAddrCity").Value = Trim(xBillAddressAddrCity)
                    .Fields("BillAddressState").Value = Trim(xBillAddressState)
                    .Fields("BillAddressPostalCode").Value = Trim(xBillAddressPostalCode)
                    .Fields("Phone").Value = Trim(xPhone)
                    .Fields("Fax").Value = Trim(XFax)

                    ' The "Account Name" column takes the QuickBooks CompanyName, not FullName.
                    ' "Account Manager" is always blank.
                    .Fields("Account Name").Value = Trim(xCompanyName)


                    .Fields("FirstName").Value = Trim(xFirstName)
                    .Fields("LastName").Value = Trim(xLastName)
                    .Fields("Account Manager").Value = ""
                    .Fields("Email").Value = Trim(xEmail)

                    ' Each customer is committed as its own insert.
                    .Update()

                End With
            Next
            ' The same recordset variable is reused for invoice headers. From here on, rs is the
            ' QBInvoices row that the line-item code reads its header values from.
            rs.Close()
            rs.Open("QBInvoices", CN, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, -1)


            Label1.Text = "Writing All QuickBooks Invoices..."

            ' Selects invoices whose customer full name is in the list; the customer query above
            ' matched names by "contains". Line items are not requested here; they are fetched one
            ' invoice at a time further down.
            oInvoiceQuery = requestMsgSet2.AppendInvoiceQueryRq

            oInvoiceQuery.ORInvoiceQuery.InvoiceFilter.EntityFilter.OREntityFilter.FullNameList.Add("Harborview Trading Co")


            oResponse = oSessionManager.DoRequests(requestMsgSet2)


            xmlMsg = oResponse.ToXMLString()
            oRetXMLDoc.LoadXml(xmlMsg)
            ' Collects every InvoiceRet at any depth. An empty list skips the invoice loop and
            ' goes straight to ProcessSalesReceipts.
            oInvoiceNodeList = oRetXMLDoc.SelectNodes("//InvoiceRet")


            xCount = oInvoiceNodeList.count
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ProgressBar1.Maximum = xCount


            For xcntr1 = 0 To xCount - 1
                ProgressBar1.Value = xcntr1 + 1
                System.Windows.Forms.Application.DoEvents()

                With rs
                    ' The new row is opened before the children are read, and columns are filled
                    ' as matching elements appear. Columns whose element is absent keep whatever
                    ' default the table gives them.
                    .AddNew()


                    For Node = 0 To oInvoiceNodeList.Item(xcntr1).childNodes.count - 1
                        Select Case oInvoiceNodeList.Item(xcntr1).childNodes(Node).name

                            Case "CustomerRef"
                                ' Assumes CustomerRef's first child is the ListID and its second
                                ' child is the FullName, taking them by position rather than by
                                ' name.
                                .Fields("CustomerRefListID").Value = oInvoiceNodeList.Item(xcntr1).childNodes(Node).childnodes(0).innertext
                                .Fields("CustomerRefFullName").Value = oInvoiceNodeList.Item(xcntr1).childNodes(Node).childnodes(1).innertext
                            Case "TxnID"
                                .Fields("TxnID").Value = oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext
                            Case "TxnDate"
                                .Fields("TxnDate").Value = oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext
                            Case "RefNumber"
                                .Fields("RefNumber").Value = oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext
                            Case "Subtotal"
                                ' Val parses the leading numeric text and returns a Double, giving
                                ' 0 when there is no number. For example, "1250.00" becomes 1250
                                ' and "" becomes 0.
                                .Fields("SubTotal").Value = Val(oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext) * 1
                            Case "SalesTaxTotal"
                                .Fields("SalesTaxTotal").Value = Val(oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext) * 1
                            Case "AppliedAmount"
                                .Fields("AppliedAmount").Value = Val(oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext) * 1
                            Case "BalanceRemaining"
                                .Fields("BalanceRemaining").Value = Val(oInvoiceNodeList.Item(xcntr1).childNodes(Node).innertext) * 1

                        End Select
                    Next
                    .Fields("TxnType").Value = "Invoice"
                    ' The total is derived from the two amounts just set on the pending row. For
                    ' example, a SubTotal of 100 and a SalesTaxTotal of 8.25 store 108.25.
                    .Fields("Invoice Total").Value = .Fields("SubTotal").Value + .Fields("SalesTaxTotal").Value
                    ' After Update the recordset stays on the newly added row. That is what lets
                    ' the code below read this invoice's TxnID and header fields back from rs.
                    .Update()


                End With


                Dim oILIQuery As QBFC14Lib.IInvoiceQuery

                ' A fresh request set is built for every invoice, so it holds just this one query.
                ' The GetAt(0) calls below depend on that.
                requestMsgSet = Nothing
                requestMsgSet = oSessionManager.CreateMsgSetRequest("US", 13, 0)
                oILIQuery = requestMsgSet.AppendInvoiceQueryRq


                oILIQuery.OwnerIDList.Add("0")
                ' Asking for line items makes the returned InvoiceRet carry its
                ' ORInvoiceLineRetList, which the loop below walks.
                oILIQuery.IncludeLineItems.SetValue(True)
                ' The invoice is matched by the TxnID of the row saved just above. Only the first
                ' invoice in the response is read below.
                oILIQuery.ORInvoiceQuery.TxnIDList.Add(CStr(rs.Fields("TxnID").Value))
                Dim oResponseILI As IMsgSetResponse
                oResponseILI = oSessionManager.DoRequests(requestMsgSet)

                Dim oILIResponse As IResponse
                ' Index 0 is the only response, because the set contains a single request.
                oILIResponse = oResponseILI.ResponseList.GetAt(0)


                Dim oIVRL As IInvoiceRetList
                ' The response detail is the list of matching invoices. Only one TxnID was asked
                ' for, so the first entry is taken as this invoice.
                oIVRL = oILIResponse.Detail
                Dim oInvoiceRet As IInvoiceRet
                oInvoiceRet = oIVRL.GetAt(0)

                Dim oInvoiceLineRetList As IORInvoiceLineRetList
                oInvoiceLineRetList = oInvoiceRet.ORInvoiceLineRetList

                ' Each top-level entry is either a single line or a group of lines, and ortype
                ' tells which branch handles it.
                For lidx As Integer = 0 To oInvoiceRet.ORInvoiceLineRetList.Count - 1
                    'a single invoice line
                    If oInvoiceRet.ORInvoiceLineRetList.GetAt(lidx).ortype = ENORInvoiceLineRet.orilrInvoiceLineRet Then
                        ' Single lines without an ItemRef get no row at all.
                        If (oInvoiceLineRetList.GetAt(lidx).InvoiceLineRet.ItemRef Is Nothing) = False Then
                            With rsL
                                .AddNew()

                                Dim oLineRetSingle As IORInvoiceLineRet = oInvoiceRet.ORInvoiceLineRetList.GetAt(lidx)


                                ' Each line row repeats the invoice's customer, reference number,
                                ' date and TxnID, read from the header row just saved in rs. TxnID
                                ' is what links line rows to their invoice.
                                .Fields("CustomerRefListID").Value = rs.Fields("CustomerRefListID").Value
                                .Fields("RefNumber").Value = rs.Fields("RefNumber").Value
                                .Fields("CustomerRefFullName").Value = rs.Fields("CustomerRefFullName").Value
                                .Fields("TxnDate").Value = rs.Fields("TxnDate").Value
                                .Fields("TxnID").Value = rs.Fields("TxnID").Value
                                If Not (oLineRetSingle Is Nothing) Then
                                    ' TxnLineID and the sales tax code are read without a Nothing
                                    ' check. The fields below are optional in the response and are
                                    ' written only when present.
                                    .Fields("TxnLineID").Value = oLineRetSingle.InvoiceLineRet.TxnLineID.GetValue()
                                    .Fields("LineTaxCode").Value = oLineRetSingle.InvoiceLineRet.SalesTaxCodeRef.ListID.GetValue()
                                    If (oLineRetSingle.InvoiceLineRet.ItemRef Is Nothing) = False Then
                                        .Fields("InvoiceLineItemRefFullName").Value = oLineRetSingle.InvoiceLineRet.ItemRef.FullName.GetValue()
                                    End If


                                    If (oLineRetSingle.InvoiceLineRet.Desc Is Nothing) = False Then

                                        .Fields("InvoiceLineDesc").Value = oLineRetSingle.InvoiceLineRet.Desc.GetValue()
                                    End If
                                    If (oLineRetSingle.InvoiceLineRet.Quantity Is Nothing) = False Then

                                        .Fields("InvoiceLineQuantity").Value = oLineRetSingle.InvoiceLineRet.Quantity.GetValue()
                                    End If
                                    If (oLineRetSingle.InvoiceLineRet.ORRate Is Nothing) = False Then
                                        .Fields("InvoiceLineRate").Value = oLineRetSingle.InvoiceLineRet.ORRate.Rate.GetValue()
                                    End If

                                    If (oLineRetSingle.InvoiceLineRet.Amount Is Nothing) = False Then

                                        .Fields("InvoiceLineAmount").Value = oLineRetSingle.InvoiceLineRet.Amount.GetValue()

                                    End If

                                    If (oLineRetSingle.InvoiceLineRet.TxnLineID Is Nothing) = False Then

                                        ' The sequence number is the line's zero-based position
                                        ' among the invoice's top-level entries. For example, for
                                        ' entries [line, line, group], the two single lines get 0
                                        ' and 1.
                                        .Fields("InvoiceLineSeqNo").Value = lidx
                                    End If

                                    ' Extra debug output is produced only for invoices of the
                                    ' fixed customer name. It has no effect on what is stored.
                                    If rs.Fields("CustomerRefFullName").Value = "Harborview Trading Co" Then
                                        Debug.Print(rs.Fields("CustomerRefFullName").Value)
                                        Debug.Print(rs.Fields("RefNumber").Value)
                                        Debug.Print(oLineRetSingle.InvoiceLineRet.TxnLineID.GetValue())
                                        Debug.Print(oLineRetSingle.InvoiceLineRet.ItemRef.ListID.GetValue())
                                    End If




                                    ' Each single line is committed as its own insert before
                                    ' moving to the next entry.
                                    .Update()
                                    oLineRetSingle = Nothing
                                End If

                            End With
                        End If
                    Else

                        'a group of invoice lines
                        Dim oLineRetGroupSingle As IORInvoiceLineRet = oInvoiceRet.ORInvoiceLineRetList.GetAt(lidx)
                        With rsL
                            ' One row is written per line inside the group, and no row is written
                            ' for the group itself. Unlike single lines, group members are written
                            ' whether or not they have an ItemRef.
                            For idxValue As Integer = 0 To oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.Count - 1
                                .AddNew()
                                .Fields("CustomerRefListID").Value = rs.Fields("CustomerRefListID").Value
                                .Fields("RefNumber").Value = rs.Fields("RefNumber").Value
                                .Fields("CustomerRefFullName").Value = rs.Fields("CustomerRefFullName").Value
                                .Fields("TxnDate").Value = rs.Fields("TxnDate").Value
                                .Fields("TxnID").Value = rs.Fields("TxnID").Value
                                .Fields("TxnLineID").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).TxnLineID.GetValue()
                                .Fields("LineTaxCode").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).SalesTaxCodeRef.ListID.GetValue()
                                If (oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).ItemRef Is Nothing) = False Then
                                    .Fields("InvoiceLineItemRefFullName").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).ItemRef.FullName.GetValue()
                                End If

                                If (oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).Desc Is Nothing) = False Then
                                    .Fields("InvoiceLineDesc").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).Desc.GetValue()
                                End If

                                If (oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).Quantity Is Nothing) = False Then
                                    .Fields("InvoiceLineQuantity").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).Quantity.GetValue()
                                End If

                                If (oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).ORRate.Rate Is Nothing) = False Then
                                    .Fields("InvoiceLineRate").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).ORRate.Rate.GetValue()
                                End If

                                If (oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).Amount Is Nothing) = False Then

                                    .Fields("InvoiceLineAmount").Value = oLineRetGroupSingle.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(idxValue).Amount.GetValue()

                                End If


                                If (oLineRetGroupSingle.InvoiceLineGroupRet.TxnLineID Is Nothing) = False Then

                                    ' Every member of a group gets the group's position as its
                                    ' sequence number. For example, for entries [line, group of
                                    ' 3], the single line gets 0 and all three group lines get 1.
                                    .Fields("InvoiceLineSeqNo").Value = lidx
                                End If
                                If rs.Fields("CustomerRefFullName").Value = "Harborview Trading Co" Then
                                    Debug.Print(rs.Fields("CustomerRefFullName").Value)
                                    Debug.Print(rs.Fields("RefNumber").Value)
                                    Debug.Print(oLineRetGroupSingle.InvoiceLineGroupRet.TxnLineID.GetValue())
                                    ' For groups, the debug output shows the group's own TxnLineID
                                    ' and item group reference, not those of the individual member
                                    ' line.
                                    Debug.Print(oLineRetGroupSingle.InvoiceLineGroupRet.ItemGroupRef.ListID.GetValue())
                                End If

                                .Update()
                            Next idxValue
                            oLineRetGroupSingle = Nothing

                        End With
                    End If


                Next lidx
                ' Lets the form repaint once all lines of this invoice have been written.
                System.Windows.Forms.Application.DoEvents()

            Next

            ' Runs while the connection, the QuickBooks session and rs (still open on QBInvoices)
            ' are all live. They are closed only after it returns.
            ProcessSalesReceipts(CN, oSessionManager, rs)

            rs.Close()
            rsL.Close()
            CN.Close()



            Me.Cursor = Cursors.Default
            sw.Stop()
            ' Reports elapsed minutes rounded to two places, with halves rounded away from zero.
            ' For example, 90 seconds shows as 1.5 and 207.36 seconds as 3.46.
            MessageBox.Show("All QuickBooks Transactions Loaded..." & vbCr & "Time Elapsed: " & Math.Round(sw.Elapsed.TotalMinutes, 2, MidpointRounding.AwayFromZero) & " Minutes", "SalesOutlook", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If


        ' This cleanup runs on both the success and the failure path. On the failure path, errors
        ' from ending a session that never began are skipped by On Error Resume Next.
        CN = Nothing
        sw = Nothing
        requestMsgSet = Nothing
        oResponse = Nothing
        requestMsgSet2 = Nothing

        oResponseXMLDoc = Nothing
        oRetXMLDoc = Nothing

        ' The session is ended before the connection is closed, matching the order in which they
        ' were opened.
        oSessionManager.EndSession()
        oSessionManager.CloseConnection()
        oSessionManager = Nothing
        Label1.Text = "Processing Complete!..."
        ' The progress bar is reset and hidden so the next run starts from an empty bar.
        ProgressBar1.Value = 0
        ProgressBar1.Visible = False
        Label1.Text = "Ready..."
    End Sub

End Class
