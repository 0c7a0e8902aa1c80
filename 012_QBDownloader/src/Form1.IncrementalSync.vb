Imports ADODB
Imports System.Xml
Imports Interop.QBFC15

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The incremental copy that the timer, the "Process to SQL Server" button and the command line
    ''' run: the QuickBooks invoices changed in the last <paramref name="days"/> days replace the rows
    ''' held for them in QBInvoices and QBInvoiceLineitems. Accounts, receipts and older invoices stay
    ''' as they are.
    ''' </summary>
    Public Sub runme(ByVal days As String)
        Dim QBSession As New QBSessionManager
        Dim QBInvXML As New Xml.XmlDocument
        Label1.Text = "Attempting to Open a QuickBooks Session..."
        Try
            QBSession.OpenConnection2("", "JalviLin QuickBooks Synchronizer", ENConnectionType.ctLocalQBD)
            QBSession.BeginSession("", ENOpenMode.omDontCare)
        Catch ex As Exception
            Label1.Text = "QuickBooks is NOT Currently Running or failed to load!"
            Return
        End Try
        Dim objInvReq As IMsgSetRequest = QBSession.CreateMsgSetRequest("US", 13, 0)
        Dim InvoiceQuery As IInvoiceQuery = objInvReq.AppendInvoiceQueryRq
        InvoiceQuery.ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(Today.AddDays(-Val(days)), True)
        InvoiceQuery.IncludeLineItems.SetValue(True)
        QBInvXML.LoadXml(QBSession.DoRequests(objInvReq).ToXMLString)
        QBSession.EndSession()
        QBSession.CloseConnection()
        Dim invoices = QBInvXML.SelectNodes("//InvoiceRet")
        Dim txnIDs As New List(Of String)
        For Each invoice As XmlNode In invoices
            txnIDs.Add(QBText(invoice, "TxnID"))
        Next

        Dim dbConnection As New ADODB.Connection
        dbConnection.ConnectionString = "Provider=SQLNCLI11;Server=(local);DATABASE=JalviLinQB;Integrated Security=SSPI;DataTypeCompatibility=80;MARS Connection=True"
        dbConnection.Mode = ADODB.ConnectModeEnum.adModeReadWrite
        dbConnection.Open()
        Label1.Text = "Removing the Changed QuickBooks Invoices..."
        For Each table In {"QBInvoices", "QBInvoiceLineitems"}
            Dim old As New Recordset
            old.Open(table, dbConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not old.EOF
                If txnIDs.Contains(old.Fields("TxnID").Value.ToString()) Then old.Delete()
                old.MoveNext()
            Loop
            old.Close()
        Next

        Label1.Text = "Writing QuickBooks Invoices..."
        Dim rs As New Recordset, rsL As New Recordset
        rs.Open("QBInvoices", dbConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        rsL.Open("QBInvoiceLineitems", dbConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        For Each invoice As XmlNode In invoices
            rs.AddNew()
            rs.Fields("CustomerRefListID").Value = QBText(invoice("CustomerRef"), "ListID")
            rs.Fields("CustomerRefFullName").Value = QBText(invoice("CustomerRef"), "FullName")
            For Each column In {"TxnID", "TxnDate", "RefNumber", "SalesTaxTotal", "AppliedAmount", "BalanceRemaining"}
                rs.Fields(column).Value = QBText(invoice, column)
            Next
            rs.Fields("SubTotal").Value = QBText(invoice, "Subtotal")
            rs.Fields("TxnType").Value = "Invoice"
            rs.Fields("Invoice Total").Value = Val(QBText(invoice, "Subtotal")) + Val(QBText(invoice, "SalesTaxTotal"))
            rs.Update()
            ' as in the full copy, lines inside a group get the group's position
            Dim l As Integer = 0
            For Each line As XmlNode In invoice.ChildNodes
                If line.Name = "InvoiceLineRet" OrElse line.Name = "InvoiceLineGroupRet" Then
                    For Each InvoiceLine As XmlNode In line.SelectNodes(If(line.Name = "InvoiceLineGroupRet", "InvoiceLineRet", "."))
                        If InvoiceLine("ItemRef") IsNot Nothing Then
                            rsL.AddNew()
                            For Each column In {"CustomerRefListID", "RefNumber", "CustomerRefFullName", "TxnDate", "TxnID"}
                                rsL.Fields(column).Value = rs.Fields(column).Value
                            Next
                            rsL.Fields("TxnLineID").Value = QBText(InvoiceLine, "TxnLineID")
                            rsL.Fields("LineTaxCode").Value = QBText(InvoiceLine("SalesTaxCodeRef"), "ListID")
                            rsL.Fields("InvoiceLineItemRefFullName").Value = QBText(InvoiceLine("ItemRef"), "FullName")
                            rsL.Fields("InvoiceLineDesc").Value = QBText(InvoiceLine, "Desc")
                            rsL.Fields("InvoiceLineQuantity").Value = QBText(InvoiceLine, "Quantity")
                            rsL.Fields("InvoiceLineRate").Value = QBText(InvoiceLine, "Rate")
                            rsL.Fields("InvoiceLineAmount").Value = QBText(InvoiceLine, "Amount")
                            rsL.Fields("InvoiceLineSeqNo").Value = l
                            rsL.Update()
                        End If
                    Next
                    l += 1
                End If
            Next
        Next
        rs.Close()
        rsL.Close()
        dbConnection.Close()
        Label1.Text = "Ready..."
    End Sub

    ' the text of a child element of a qbXML record, Nothing where the record lacks it
    Private Shared Function QBText(ByVal node As XmlNode, ByVal name As String) As String
        Return node?.Item(name)?.InnerText
    End Function
End Class
