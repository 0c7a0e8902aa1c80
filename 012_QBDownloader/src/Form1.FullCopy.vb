' Copies customer and invoice data for one fixed customer name from the running QuickBooks company
' file into a local SQL Server database, replacing what the target tables held before. A single
' QBFC session serves three kinds of request. A customer query and an invoice query return XML
' that is walked node by node. A per-invoice query by transaction ID returns typed objects that
' supply the line items. Rows go through ADODB recordsets on one MARS-enabled connection: first
' the account table, then the same recordset reopened on the invoice table while a second
' recordset stays open on the line-item table. The invoice recordset, the connection and the
' session are then passed on to ProcessSalesReceipts.
Imports ADODB
Imports Interop.QBFC15
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Runtime.InteropServices.Marshal
Imports System.Math
Imports System.Xml
Imports System.Collections.Generic
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "Transactions"
#Region "Accounts"
    ''' <summary>
    ''' Runs the whole download in a fixed order: open the QuickBooks session, empty the three
    ''' target tables, load accounts, load invoices with their line items, hand off to
    ''' ProcessSalesReceipts, then close everything and report the elapsed minutes. It takes no
    ''' arguments and returns nothing; its only outputs are database rows, debug output, Label1 text
    ''' and the ProgressBar1 position.
    ''' </summary>
    Private Sub GetAccountsSQL()
        ' With this in force a failing statement never stops the routine: execution moves to the
        ' next line and Err keeps the error number. The session check below depends on that. Any
        ' later failure, such as a missing column, an absent XML node or a failed request, is
        ' passed over without notice, so a row can be saved with some columns left unset.
        On Error Resume Next
        ' Times the full run, including the database deletes and ProcessSalesReceipts; the
        ' completion message shows the result in minutes.
        Dim dbTimer As New Stopwatch()
        dbTimer.Reset()
        dbTimer.Start()
        Dim QBSession As QBSessionManager
        Dim objReq As IMsgSetRequest
        Dim objResp As IMsgSetResponse
        Dim objInvReq As IMsgSetRequest
        Dim objInvResp As IMsgSetResponse
        Dim CustomerQuery As ICustomerQuery
        Dim dbConnection As ADODB.Connection
        Dim QBActXML As System.Xml.XmlDocument
        Dim QBInvXML As System.Xml.XmlDocument
        'running tallies
        Dim i, Item, ChildItem As Object
        ' Counters and node lists are declared as Object, so the XML node lists are reached by
        ' late binding and the counters are converted at each use, as in i + 1 for the progress
        ' bar.
        Dim inv, InvoiceItem As Object

        ' The wait cursor stays until the default is restored, either in the error branch or just
        ' before the completion message.
        Cursor = Cursors.WaitCursor
        Label1.Text = "Attempting to Open a QuickBooks Session..."
        QBSession = New QBSessionManager
        ' Opens a connection to the desktop QuickBooks program on this machine; the application
        ' name string identifies this program to QuickBooks.
        QBSession.OpenConnection2("", "JalviLin QuickBooks Synchronizer", ENConnectionType.ctLocalQBD)
        ' Begins a session on the company file QuickBooks has open; omDontCare accepts whichever
        ' single-user or multi-user mode that file is in.
        QBSession.BeginSession("", ENOpenMode.omDontCare)

        ' This text is set before Err is tested, so it also appears when opening failed; the error
        ' branch below only adds a message box.
        Label1.Text = "QuickBooks Session Valid..."
        ' An error from OpenConnection2 or BeginSession, for example when QuickBooks is not
        ' running, leaves Err.Number non-zero. That selects the message-box branch and skips all
        ' database work. The cleanup after End If still runs on both paths.
        If Not Err.Number = 0 Then
            Cursor = Cursors.Default
            MessageBox.Show("QuickBooks is NOT Currently Running or failed to load!", "JalviLin", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' All three tables are emptied before any query is sent to QuickBooks. If QuickBooks
            ' then returns no matching customers or invoices, the tables end up empty rather than
            ' keeping older rows.
            Label1.Text = "Removing All QuickBooks Accounts..."
            dbConnection = New ADODB.Connection
            ' MARS lets rs and rsL stay open on this one connection at the same
            ' time. DataTypeCompatibility=80 makes the native client report newer SQL types in
            ' forms ADO can handle.
            dbConnection.ConnectionString = "Provider=SQLNCLI11;Server=(local);DATABASE=JalviLinQB;Integrated Security=SSPI;DataTypeCompatibility=80;MARS Connection=True"
            ' Read-write mode is needed because the routine deletes rows and inserts rows through
            ' optimistic-lock recordsets on this one connection.
            dbConnection.Mode = ADODB.ConnectModeEnum.adModeReadWrite
            dbConnection.Open()

            ' The deletes run as separate plain commands with no enclosing transaction, so each
            ' one takes effect at once.
            dbConnection.Execute("Delete from QBAccounts")

            Label1.Text = "Removing All QuickBooks Invoices..."
            dbConnection.Execute("Delete from QBInvoices")

            Label1.Text = "Removing All QuickBooks Invoice Line Items..."
            dbConnection.Execute("Delete from QBInvoiceLineitems")

            ' Separate documents hold the customer response and the invoice response. Both are
            ' parsed from the response's XML text rather than read through typed QBFC objects.
            QBActXML = New System.Xml.XmlDocument
            QBInvXML = New System.Xml.XmlDocument

            'Then we set up the basic structure of the request and response messages
            objReq = QBSession.CreateMsgSetRequest("US", 13, 0)
            ' Both request sets target the US edition with SDK message version 13.0. A second set
            ' is needed for invoices because objReq already carries the customer query, and
            ' DoRequests sends every request in a set.
            objInvReq = QBSession.CreateMsgSetRequest("US", 13, 0)

            Label1.Text = "Query All QuickBooks Accounts..."
            CustomerQuery = objReq.AppendCustomerQueryRq

            ' Only active customers whose name contains the fixed string are returned. mcContains
            ' matches the string anywhere in the name, so any customer whose name includes it is
            ' also returned.
            CustomerQuery.ORCustomerListQuery.CustomerListFilter.ActiveStatus.SetValue(ENActiveStatus.asActiveOnly)
            CustomerQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameFilter.Name.SetValue("Northwind Traders")
            CustomerQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameFilter.MatchCriterion.SetValue(ENMatchCriterion.mcContains)

            ' IncludeRetElementList limits each CustomerRet to the listed elements. Tags not
            ' listed here, such as EditSequence, TimeCreated, TimeModified and Name, are not
            ' requested, so their cases in the Select Case below keep their empty defaults.
            CustomerQuery.IncludeRetElementList.Add("ListID")
            CustomerQuery.IncludeRetElementList.Add("FullName")
            CustomerQuery.IncludeRetElementList.Add("BillAddress")
            CustomerQuery.IncludeRetElementList.Add("Phone")
            CustomerQuery.IncludeRetElementList.Add("Fax")
            CustomerQuery.IncludeRetElementList.Add("CompanyName")
            CustomerQuery.IncludeRetElementList.Add("FirstName")
            CustomerQuery.IncludeRetElementList.Add("LastName")
            CustomerQuery.IncludeRetElementList.Add("Email")
            CustomerQuery.IncludeRetElementList.Add("AdditionalContactRef")
            CustomerQuery.IncludeRetElementList.Add("AccountNumber")
            'We need to now follow the precedure for coding that's set up  
            'in the QB SDK by Intuit
            'start by getting the QB Responses
            objResp = QBSession.DoRequests(objReq)
            'Now we load XML object with the QB response
            Dim xmlResp As Object
            Dim nodeList1 As Object
            Dim count1 As Object
            'get response text
            xmlResp = objResp.ToXMLString
            ' The response text is parsed into a DOM so that customers can be picked with XPath
            ' and each field read by its tag name.
            QBActXML.LoadXml(xmlResp)
            'set up the response Node
            'query customer nodes
            nodeList1 = QBActXML.SelectNodes("//CustomerRet")
            'find out how many customer accounts there are in to the QB response node
            count1 = nodeList1.count
            Dim rs As ADODB.Recordset
            Dim rsL As ADODB.Recordset

            ProgressBar1.Visible = True
            ' One progress step per CustomerRet node. If no customer matches, the maximum is 0 and
            ' the account loop does not run at all.
            ProgressBar1.Maximum = count1

            rs = New ADODB.Recordset
            ' Opening the table by name with a dynamic cursor and optimistic locking lets AddNew
            ' and Update insert rows directly, without writing SQL.
            rs.Open("QBAccounts", dbConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            rsL = New ADODB.Recordset
            ' rsL stays open through both the account phase and the invoice phase and receives
            ' line items while rs is switched to the invoice table. Keeping two recordsets active
            ' on one connection like this is why MARS is on.
            rsL.Open("QBInvoiceLineitems", dbConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' One pass per CustomerRet node, in document order.
            For i = 0 To count1 - 1

                ' i starts at 0, so i + 1 reaches the maximum exactly on the last customer: with 3
                ' customers the bar shows 1, 2 and then 3.
                ProgressBar1.Value = i + 1
                Dim QBAccount As String
                Dim account As String
                Dim accountID As String
                Dim accountAddr1 As String
                Dim accountAddr2 As String
                Dim accountAddr3 As String
                Dim accountCity As String
                Dim accountState As String
                Dim accountPostalcode As String
                Dim accountCountry As String
                Dim accountNote As String
                Dim editsequence As String
                Dim timecreated As String
                Dim timemodified As String
                Dim firstname As String
                Dim lastname As String
                Dim email As String
                Dim phone As String
                Dim fax As String
                Dim accountNumber As String
                Dim coname As String
                Dim companyname As String
                Dim website As String
                Dim temp As String

                ' Locals declared inside a loop keep their value between iterations unless
                ' assigned. Resetting them here means a tag missing from this customer yields an
                ' empty string, not the previous customer's value.
                accountID = ""
                editsequence = ""
                timecreated = ""
                timemodified = ""
                account = ""
                coname = ""
                firstname = ""
                lastname = ""
                email = ""
                website = ""
                accountAddr1 = ""
                accountAddr2 = ""
                accountAddr3 = ""
                accountCity = ""
                accountState = ""
                accountPostalcode = ""
                accountCountry = ""
                accountNote = ""
                phone = ""
                fax = ""
                companyname = ""
                accountNumber = ""
                temp = ""

                'read the list of customers element by element
                'the customer name, primary key and edit sequence for updates
                For Item = 0 To nodeList1.Item(i).childNodes.count - 1
                    ' Each direct child of the CustomerRet is matched by its tag name; tags with
                    ' no case here are ignored.
                    Select Case nodeList1.Item(i).childNodes(Item).name
                        Case "AccountNumber"
                            ' The "Account Manager" column is always written as an empty string.
                            accountNumber = nodeList1.Item(i).childNodes(Item).innerText
                        Case "ListID"
                            accountID = nodeList1.Item(i).childNodes(Item).innerText
                        Case "EditSequence"
                            editsequence = nodeList1.Item(i).childNodes(Item).innerText
                        Case "TimeCreated"
                            timecreated = nodeList1.Item(i).childNodes(Item).innerText
                        Case "TimeModified"
                            timemodified = nodeList1.Item(i).childNodes(Item).innerText
                        Case "FullName"
                            account = nodeList1.Item(i).childNodes(Item).innerText
                        Case "Name"
                            coname = nodeList1.Item(i).childNodes(Item).innerText
                        Case "CompanyName"
                            'keep this tag for software packages that have one contact for the company
                            companyname = nodeList1.Item(i).childNodes(Item).innerText
                        Case "FirstName"
                            firstname = nodeList1.Item(i).childNodes(Item).innerText
                        Case "LastName"
                            lastname = nodeList1.Item(i).childNodes(Item).innerText
                        Case "Email"
                            email = nodeList1.Item(i).childNodes(Item).innerText
                        Case "Phone"
                            phone = nodeList1.Item(i).childNodes(Item).innerText
                        Case "Fax"
                            fax = nodeList1.Item(i).childNodes(Item).innerText
                        Case "AdditionalContactRef"
                            ' The contact reference is read by position: its first child is taken
                            ' as the contact name and its second as the value. Only an entry named
                            ' Website sets website, and when several match, the last one wins.
                            If nodeList1.Item(i).childNodes(Item).childNodes(0).Text = "Website" Then
                                website = nodeList1.Item(i).childNodes(Item).childNodes(1).innerText
                            End If
                        Case "BillAddress"
                            ' Walks the address sub-elements and sends each recognised line or
                            ' part to its own variable.
                            For ChildItem = 0 To nodeList1.Item(i).childNodes(Item).childnodes.count - 1
                                temp = ""
                                ' A child with no name falls through to the empty case and matches
                                ' nothing.
                                If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).name IsNot Nothing Then
                                    temp = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).name
                                Else
                                    temp = ""
                                End If
                                Select Case temp
                                    Case "Addr1"
                                        ' Each value is cleared before reading, so an address part
                                        ' is filled only when its tag is present in this
                                        ' BillAddress.
                                        accountAddr1 = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountAddr1 = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "Addr2"
                                        accountAddr2 = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountAddr2 = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "Addr3"
                                        accountAddr3 = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountAddr3 = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "City"
                                        accountCity = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountCity = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "State"
                                        accountState = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountState = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "PostalCode"
                                        accountPostalcode = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountPostalcode = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "Country"
                                        accountCountry = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountCountry = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                    Case "Note"
                                        accountNote = ""
                                        If nodeList1.Item(i).childNodes(Item).childnodes(ChildItem) IsNot Nothing Then
                                            accountNote = nodeList1.Item(i).childNodes(Item).childnodes(ChildItem).innertext
                                        End If
                                End Select
                            Next
                    End Select
                Next
                ' Builds a readable block of the parsed values for debug output. Every line but
                ' the last ends with a carriage return, Chr(13).
                QBAccount = ""
                QBAccount = QBAccount & "ListID      :" & accountID & Chr(13)
                QBAccount = QBAccount & "FullName    :" & account & Chr(13)
                QBAccount = QBAccount & "BillAddress1:" & accountAddr1 & Chr(13)
                QBAccount = QBAccount & "BillAddress2:" & accountAddr2 & Chr(13)
                QBAccount = QBAccount & "BillAddress3:" & accountAddr3 & Chr(13)
                QBAccount = QBAccount & "City        :" & accountCity & Chr(13)
                QBAccount = QBAccount & "State       :" & accountState & Chr(13)
                QBAccount = QBAccount & "PostalCode  :" & accountPostalcode & Chr(13)
                QBAccount = QBAccount & "Phone       :" & phone & Chr(13)
                QBAccount = QBAccount & "Fax         :" & fax & Chr(13)
                QBAccount = QBAccount & "FirstName   :" & firstname & Chr(13)
                QBAccount = QBAccount & "LastName    :" & lastname & Chr(13)
                QBAccount = QBAccount & "Email       :" & email & Chr(13)
                QBAccount = QBAccount & "Company     :" & companyname & Chr(13)
                QBAccount = QBAccount & "Website     :" & website & Chr(13)
                QBAccount = QBAccount & "Account No. :" & accountNumber
                ' Shows the current customer and its first address line. DoEvents lets the label
                ' and the bar repaint while the loop is still running.
                Label1.Text = "Writing: " & account & " - (" & accountAddr1 & ")"
                Application.DoEvents()
                Debug.Print(QBAccount)

                Dim accountGUID As Guid
                accountGUID = Guid.NewGuid()
                With rs

                    ' One row per customer, with every value trimmed before it is stored. Account
                    ' Name takes CompanyName rather than FullName, the city goes into
                    ' BillAddressAddrCity, and Account Manager is written as an empty string.
                    .AddNew()
                    .Fields("ListID").Value = Trim(accountID)
                    .Fields("AccountNumber").Value = Trim(accountNumber)
                    .Fields("FullName").Value = Trim(account)
                    .Fields("BillAddressAddr1").Value = Trim(accountAddr1)
                    .Fields("BillAddressAddr2").Value = Trim(accountAddr2)
                    .Fields("BillAddressAddr3").Value = Trim(accountAddr3)
                    .Fields("BillAddressAddrCity").Value = Trim(accountCity)
                    .Fields("BillAddressState").Value = Trim(accountState)
                    .Fields("BillAddressPostalCode").Value = Trim(accountPostalcode)
                    .Fields("Phone").Value = Trim(phone)
                    .Fields("Fax").Value = Trim(fax)
                    .Fields("Account Name").Value = Trim(companyname)
                    .Fields("FirstName").Value = Trim(firstname)
                    .Fields("LastName").Value = Trim(lastname)
                    .Fields("Account Manager").Value = ""
                    .Fields("Email").Value = Trim(email)
                    ' Update saves the new row at once. Under On Error Resume Next a rejected row
                    ' is skipped and the loop goes on to the next customer.
                    .Update()

                End With

            Next

            ' rs is reused: it is closed on the accounts table and reopened on the invoice table
            ' with the same cursor settings. It is still open on that table when it is passed to
            ' ProcessSalesReceipts.
            rs.Close()
            rs.Open("QBInvoices", dbConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            Label1.Text = "Writing All QuickBooks Invoices..."

            Dim InvoiceQuery As IInvoiceQuery
            Dim InvoiceQueryList As Object
            ' FullNameList matches a customer's full name exactly, not by the contains match used
            ' in the customer query. Invoices for customers found only by a partial name match are
            ' therefore not requested.
            InvoiceQuery = objInvReq.AppendInvoiceQueryRq
            InvoiceQuery.ORInvoiceQuery.InvoiceFilter.EntityFilter.OREntityFilter.FullNameList.Add("Northwind Traders")
            'We need to now follow the precedure for coding that's set up  
            'in the QB SDK by Intuit
            'start by getting the QB Responses
            objInvResp = QBSession.DoRequests(objInvReq)
            'Now we load XML object with the QB response

            Dim count As Object
            'get response text
            xmlResp = objInvResp.ToXMLString
            ' This XML supplies only the invoice header fields, because this request does not set
            ' IncludeLineItems. Line items come later from a separate typed query for each
            ' invoice.
            QBInvXML.LoadXml(xmlResp)

            'query invoice nodes
            InvoiceQueryList = QBInvXML.SelectNodes("//InvoiceRet")
            count = InvoiceQueryList.count
            ProgressBar1.Visible = True
            ProgressBar1.Minimum = 0
            ' The bar is reset to a 0 to count range for the invoice phase.
            ProgressBar1.Maximum = count
            For inv = 0 To count - 1

                ProgressBar1.Value = inv + 1

                Application.DoEvents()

                ' AddNew starts one invoice row. Fields are set as their tags appear, so a tag
                ' absent from the InvoiceRet leaves its column unset.
                rs.AddNew()
                For InvoiceItem = 0 To InvoiceQueryList.Item(inv).childNodes.count - 1
                    Select Case InvoiceQueryList.Item(inv).childNodes(InvoiceItem).name
                        Case "CustomerRef"
                            ' CustomerRef children are read by position: the first is taken as the
                            ' ListID and the second as the FullName.
                            rs.Fields("CustomerRefListID").Value = InvoiceQueryList.Item(inv).childNodes(InvoiceItem).childnodes(0).innertext
                            rs.Fields("CustomerRefFullName").Value = InvoiceQueryList.Item(inv).childNodes(InvoiceItem).childnodes(1).innertext
                        Case "TxnID"
                            rs.Fields("TxnID").Value = InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext
                        Case "TxnDate"
                            rs.Fields("TxnDate").Value = InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext
                        Case "RefNumber"
                            rs.Fields("RefNumber").Value = InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext
                        Case "Subtotal"

                            ' Val reads the leading numeric part of the text and returns 0 when
                            ' there is none; multiplying by 1 keeps the result numeric. For
                            ' example, "125.50" is stored as 125.5.
                            rs.Fields("SubTotal").Value = Val(InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext) * 1
                        Case "SalesTaxTotal"
                            rs.Fields("SalesTaxTotal").Value = Val(InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext) * 1
                        Case "AppliedAmount"
                            rs.Fields("AppliedAmount").Value = Val(InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext) * 1
                        Case "BalanceRemaining"
                            rs.Fields("BalanceRemaining").Value = Val(InvoiceQueryList.Item(inv).childNodes(InvoiceItem).innertext) * 1
                    End Select
                Next
                rs.Fields("TxnType").Value = "Invoice"
                ' Invoice Total is computed from the row's own fields rather than read from
                ' QuickBooks: a SubTotal of 100 plus a SalesTaxTotal of 8.25 gives 108.25.
                rs.Fields("Invoice Total").Value = rs.Fields("SubTotal").Value + rs.Fields("SalesTaxTotal").Value
                ' The row is saved before the line-item query, so rs.Fields still hold this
                ' invoice's values when they are copied onto each line row below.
                rs.Update()

                'okay now we need to do a whole big lot of work to cater for the fact that a query against Line Items is not implemented.
                'in each of the invoice entries and line items there are a couple of ways that the line item which is part of a group can be interrogated 
                'to get the data we are after
                'the difference between QuickBooks Pro 2003 and QuickBooks Premier 2004 makes for some ok changes to do this.

                'want to be able to query a specific edit sequence and then grab an ID back 
                Dim LocalobjReq As IMsgSetRequest
                Dim LocalobjResp As IMsgSetResponse
                Dim LocalInvoiceQuery As IInvoiceQuery
                LocalobjReq = Nothing
                ' A fresh request set is built for each invoice, so each DoRequests call carries
                ' just this one query.
                LocalobjReq = QBSession.CreateMsgSetRequest("US", 13, 0)
                LocalInvoiceQuery = LocalobjReq.AppendInvoiceQueryRq
                ' Asks QuickBooks to return the invoice's public custom data (owner ID 0) along
                ' with its other fields.
                LocalInvoiceQuery.OwnerIDList.Add("0")
                ' Unlike the XML invoice query above, this query asks for the invoice's line
                ' items.
                LocalInvoiceQuery.IncludeLineItems.SetValue(True)
                ' The lookup is by the TxnID of the invoice row just written, so exactly that
                ' invoice is returned (GetAt(0) below) and supplies the line items.
                LocalInvoiceQuery.ORInvoiceQuery.TxnIDList.Add(CStr(rs.Fields("TxnID").Value))
                LocalobjResp = QBSession.DoRequests(LocalobjReq)
                Dim LocalResponse As IResponse
                Dim LocalInvoiceRetList As IInvoiceRetList
                Dim LocalInvoiceRet As IInvoiceRet
                Dim invoicelineList As IORInvoiceLineRetList

                ' Only the first response is read, which matches the single query in this request
                ' set; its Detail is then used as an invoice list.
                LocalResponse = LocalobjResp.ResponseList.GetAt(0)
                'Get the response list from the response object
                LocalInvoiceRetList = LocalResponse.Detail
                'Since we got this response in a list but only asked for 1 entity it is reasonable to
                'assume that all the detail that we need is within the first element of the list
                LocalInvoiceRet = LocalInvoiceRetList.GetAt(0)
                ' invoicelineList and LocalInvoiceRet.ORInvoiceLineRetList refer to the same list,
                ' and the loop below reaches it both ways.
                invoicelineList = LocalInvoiceRet.ORInvoiceLineRetList

                'this is the useful bit if the line item data is there
                'two cases to consider
                'a line item array with just one item in it but contains a group item on its own.
                'a line item that is a single entry ie that stands alone maybe that structure will predominate but allow for the group item on its own within account sizes
                'create a line item record for each item in the list
                For l As Integer = 0 To LocalInvoiceRet.ORInvoiceLineRetList.Count - 1
                    'check to see what the first line in the item is
                    'The Line Type (InvoiceLineRet or InvoiceLineGroupRet) can be determined using the ortype property.
                    If LocalInvoiceRet.ORInvoiceLineRetList.GetAt(l).ortype = ENORInvoiceLineRet.orilrInvoiceLineRet Then
                        ' If InvoiceLine is found
                        If Not invoicelineList.GetAt(l).InvoiceLineRet.ItemRef Is Nothing Then
                            ' A plain invoice line produces one row, but only when it has an
                            ' ItemRef; a plain line without one writes nothing.
                            With rsL
                                .AddNew()
                                'an invoice line is just one thing to hook into our records
                                Dim InvoiceLine As IORInvoiceLineRet
                                ' Fetches the same list element tested above so its InvoiceLineRet
                                ' can be read.
                                InvoiceLine = LocalInvoiceRet.ORInvoiceLineRetList.GetAt(l)

                                ' The header values are copied from the invoice row just saved in
                                ' rs, which ties each line row to its invoice by TxnID.
                                .Fields("CustomerRefListID").Value = rs.Fields("CustomerRefListID").Value
                                .Fields("RefNumber").Value = rs.Fields("RefNumber").Value
                                .Fields("CustomerRefFullName").Value = rs.Fields("CustomerRefFullName").Value
                                .Fields("TxnDate").Value = rs.Fields("TxnDate").Value
                                .Fields("TxnID").Value = rs.Fields("TxnID").Value
                                If Not InvoiceLine Is Nothing Then
                                    .Fields("TxnLineID").Value = InvoiceLine.InvoiceLineRet.TxnLineID.GetValue()
                                    .Fields("LineTaxCode").Value = InvoiceLine.InvoiceLineRet.SalesTaxCodeRef.ListID.GetValue()
                                    ' Optional elements come back as Nothing when QuickBooks
                                    ' leaves them out, so each is tested before GetValue is
                                    ' called, and an absent one leaves its column unset.
                                    If Not InvoiceLine.InvoiceLineRet.ItemRef Is Nothing Then
                                        .Fields("InvoiceLineItemRefFullName").Value = InvoiceLine.InvoiceLineRet.ItemRef.FullName.GetValue()
                                    End If
                                    If Not InvoiceLine.InvoiceLineRet.Desc Is Nothing Then
                                        .Fields("InvoiceLineDesc").Value = InvoiceLine.InvoiceLineRet.Desc.GetValue()
                                    End If
                                    If Not InvoiceLine.InvoiceLineRet.Quantity Is Nothing Then
                                        .Fields("InvoiceLineQuantity").Value = InvoiceLine.InvoiceLineRet.Quantity.GetValue()
                                    End If
                                    If Not InvoiceLine.InvoiceLineRet.ORRate Is Nothing Then
                                        .Fields("InvoiceLineRate").Value = InvoiceLine.InvoiceLineRet.ORRate.Rate.GetValue()
                                    End If
                                    If Not InvoiceLine.InvoiceLineRet.Amount Is Nothing Then
                                        .Fields("InvoiceLineAmount").Value = InvoiceLine.InvoiceLineRet.Amount.GetValue()
                                    End If
                                    If Not InvoiceLine.InvoiceLineRet.TxnLineID Is Nothing Then
                                        ' InvoiceLineSeqNo is the zero-based position of the line
                                        ' in the invoice's line list, so the third line gets 2.
                                        .Fields("InvoiceLineSeqNo").Value = l
                                    End If
                                    ' Debug output is written for rows whose customer full name
                                    ' equals the fixed name; the exact-name invoice filter above
                                    ' means every fetched invoice has that name.
                                    If rs.Fields("CustomerRefFullName").Value = "Northwind Traders" Then
                                        Debug.Print(CStr(rs.Fields("CustomerRefFullName").Value))
                                        Debug.Print(CStr(rs.Fields("RefNumber").Value))
                                        Debug.Print(InvoiceLine.InvoiceLineRet.TxnLineID.GetValue())
                                        Debug.Print(InvoiceLine.InvoiceLineRet.ItemRef.ListID.GetValue())
                                    End If
                                    .Update()
                                    InvoiceLine = Nothing
                                End If
                            End With

                        Else
                            'do nothing
                        End If
                    Else
                        ' A line that is not a plain InvoiceLineRet is treated as a group. One row
                        ' is written for each line inside the group, and the group line itself
                        ' gets no row.
                        Dim IL As IORInvoiceLineRet
                        IL = LocalInvoiceRet.ORInvoiceLineRetList.GetAt(l)
                        With rsL
                            ' Every member line gets the same header copy from rs that a plain
                            ' line gets.
                            For g As Integer = 0 To IL.InvoiceLineGroupRet.InvoiceLineRetList.Count - 1
                                .AddNew()
                                .Fields("CustomerRefListID").Value = rs.Fields("CustomerRefListID").Value
                                .Fields("RefNumber").Value = rs.Fields("RefNumber").Value
                                .Fields("CustomerRefFullName").Value = rs.Fields("CustomerRefFullName").Value
                                .Fields("TxnDate").Value = rs.Fields("TxnDate").Value
                                .Fields("TxnID").Value = rs.Fields("TxnID").Value
                                .Fields("TxnLineID").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).TxnLineID.GetValue()
                                .Fields("LineTaxCode").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).SalesTaxCodeRef.ListID.GetValue()
                                If Not IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).ItemRef Is Nothing Then
                                    .Fields("InvoiceLineItemRefFullName").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).ItemRef.FullName.GetValue()
                                End If
                                If Not IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).Desc Is Nothing Then
                                    .Fields("InvoiceLineDesc").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).Desc.GetValue()
                                End If
                                If Not IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).Quantity Is Nothing Then
                                    .Fields("InvoiceLineQuantity").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).Quantity.GetValue()
                                End If
                                If Not IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).ORRate.Rate Is Nothing Then
                                    .Fields("InvoiceLineRate").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).ORRate.Rate.GetValue()
                                End If
                                If Not IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).Amount Is Nothing Then
                                    .Fields("InvoiceLineAmount").Value = IL.InvoiceLineGroupRet.InvoiceLineRetList.GetAt(g).Amount.GetValue()
                                End If
                                ' The sequence number depends on the group's TxnLineID, not on the
                                ' member's, and all members of one group share the group's
                                ' position l. For example, every member of the group at position 1
                                ' gets 1.
                                If Not IL.InvoiceLineGroupRet.TxnLineID Is Nothing Then
                                    .Fields("InvoiceLineSeqNo").Value = l
                                End If
                                If rs.Fields("CustomerRefFullName").Value = "Northwind Traders" Then
                                    Debug.Print(CStr(rs.Fields("CustomerRefFullName").Value))
                                    Debug.Print(CStr(rs.Fields("RefNumber").Value))
                                    Debug.Print(IL.InvoiceLineGroupRet.TxnLineID.GetValue())
                                    ' CObj switches this call to late binding, so ItemRef is
                                    ' looked up on the group object at run time.
                                    Debug.Print(CStr(CObj(IL.InvoiceLineGroupRet).ItemRef.ListID.GetValue()))
                                End If
                                .Update()

                            Next
                            IL = Nothing
                        End With
                    End If

                Next

                ' Yields to the UI once per invoice, after all of that invoice's line rows have
                ' been written.
                Application.DoEvents()
            Next

            ' rs is still open on the invoice table. It is passed together with the open
            ' connection and the live session, so ProcessSalesReceipts runs before any of them is
            ' closed.
            ProcessSalesReceipts(dbConnection, QBSession, rs)

            ' Both recordsets are closed before the connection they use.
            rs.Close()
            rsL.Close()
            dbConnection.Close()


            Cursor = Cursors.Default

            dbTimer.Stop()
            ' Minutes are rounded to two places, with halves rounded away from zero: a run of 125
            ' seconds is 2.0833 minutes and is shown as 2.08.
            MessageBox.Show("All QuickBooks Transactions Loaded..." & Chr(13) & "Time Elapsed: " & Math.Round(dbTimer.Elapsed.TotalMinutes, 2, MidpointRounding.AwayFromZero) & " Minutes", "JalviLin", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' This cleanup runs on both branches. On the error path the database connection and the
        ' request objects were never created.
        dbConnection = Nothing
        dbTimer = Nothing
        objReq = Nothing
        objResp = Nothing
        objInvReq = Nothing
        objInvResp = Nothing
        QBActXML = Nothing
        QBInvXML = Nothing
        ' The session is ended before the connection is closed. On the failure path these calls
        ' can raise errors, which On Error Resume Next passes over.
        QBSession.EndSession()
        QBSession.CloseConnection()
        QBSession = Nothing

        ' The final status text replaces this message straight away, with no DoEvents call in
        ' between, and the bar is hidden until the next run.
        Label1.Text = "Processing Complete!..."
        ProgressBar1.Value = 0
        ProgressBar1.Visible = False

        Label1.Text = "Ready..."

    End Sub
#End Region
#End Region

End Class
