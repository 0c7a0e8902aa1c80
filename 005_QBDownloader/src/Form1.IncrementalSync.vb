Imports ADODB
Imports System.Xml
Imports QBFC14Lib

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The incremental copy that the timer, the "Process to SQL Server" button and the command line
    ''' (days, type) run: the QuickBooks transactions of one type ("Invoice" or "Sales Order")
    ''' changed in the last <paramref name="days"/> days replace the rows held for them in QBInvoices
    ''' (TxnType = the type) and QBInvoiceLineitems. Accounts and other transactions stay as they are.
    ''' </summary>
    Sub runme(ByVal days As String, ByVal txnType As String)
        Dim oSessionManager As New QBSessionManager
        Dim oRetXMLDoc As New XmlDocument
        Label1.Text = "Attempting to Open a QuickBooks Session..."
        Try
            oSessionManager.OpenConnection2("", "SalesOutlook QuickBooks Synchronizer", ENConnectionType.ctLocalQBD)
            oSessionManager.BeginSession("", ENOpenMode.omDontCare)
        Catch ex As Exception
            Label1.Text = "QuickBooks is NOT Currently Running or failed to load!"
            Return
        End Try
        Dim requestMsgSet As IMsgSetRequest = oSessionManager.CreateMsgSetRequest("US", 13, 0)
        Dim since As Date = Today.AddDays(-Val(days))
        If txnType = "Sales Order" Then
            With requestMsgSet.AppendSalesOrderQueryRq
                .ORTxnNoAccountQuery.TxnFilterNoAccount.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(since, True)
                .IncludeLineItems.SetValue(True)
            End With
        Else
            With requestMsgSet.AppendInvoiceQueryRq
                .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(since, True)
                .IncludeLineItems.SetValue(True)
            End With
        End If
        oRetXMLDoc.LoadXml(oSessionManager.DoRequests(requestMsgSet).ToXMLString())
        oSessionManager.EndSession()
        oSessionManager.CloseConnection()
        Dim txns = oRetXMLDoc.SelectNodes("//InvoiceRet | //SalesOrderRet")
        Dim txnIDs As New List(Of String)
        For Each txn As XmlNode In txns
            txnIDs.Add(QBText(txn, "TxnID"))
        Next

        Dim CN As New ADODB.Connection
        CN.ConnectionString = "Provider=SQLNCLI11;Server=(local);DATABASE=SalesOutlookQB;Integrated Security=SSPI;DataTypeCompatibility=80;MARS Connection=True"
        CN.Mode = ConnectModeEnum.adModeReadWrite
        CN.Open()
        Label1.Text = "Removing the Changed QuickBooks Transactions..."
        For Each table In {"QBInvoices", "QBInvoiceLineitems"}
            Dim old As New ADODB.Recordset
            old.Open(table, CN, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, -1)
            While Not old.EOF
                If txnIDs.Contains(old.Fields("TxnID").Value.ToString()) Then old.Delete()
                old.MoveNext()
            End While
            old.Close()
        Next

        Label1.Text = "Writing QuickBooks " & txnType & "s..."
        Dim rs As New ADODB.Recordset, rsL As New ADODB.Recordset
        rs.Open("QBInvoices", CN, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, -1)
        rsL.Open("QBInvoiceLineitems", CN, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, -1)
        For Each txn As XmlNode In txns
            rs.AddNew()
            rs.Fields("CustomerRefListID").Value = QBText(txn("CustomerRef"), "ListID")
            rs.Fields("CustomerRefFullName").Value = QBText(txn("CustomerRef"), "FullName")
            For Each column In {"TxnID", "TxnDate", "RefNumber", "SalesTaxTotal", "AppliedAmount", "BalanceRemaining"}
                rs.Fields(column).Value = QBText(txn, column)
            Next
            rs.Fields("SubTotal").Value = QBText(txn, "Subtotal")
            rs.Fields("TxnType").Value = txnType
            rs.Fields("Invoice Total").Value = Val(QBText(txn, "Subtotal")) + Val(QBText(txn, "SalesTaxTotal"))
            rs.Update()
            ' as in the full copy, lines inside a group get the group's position
            Dim seq As Integer = 0
            For Each line As XmlNode In txn.ChildNodes
                If line.Name.EndsWith("LineRet") OrElse line.Name.EndsWith("LineGroupRet") Then
                    For Each l As XmlNode In line.SelectNodes(If(line.Name.EndsWith("GroupRet"), "*[contains(name(), 'LineRet')]", "."))
                        If l("ItemRef") IsNot Nothing Then
                            rsL.AddNew()
                            For Each column In {"CustomerRefListID", "RefNumber", "CustomerRefFullName", "TxnDate", "TxnID"}
                                rsL.Fields(column).Value = rs.Fields(column).Value
                            Next
                            rsL.Fields("TxnLineID").Value = QBText(l, "TxnLineID")
                            rsL.Fields("LineTaxCode").Value = QBText(l("SalesTaxCodeRef"), "ListID")
                            rsL.Fields("InvoiceLineItemRefFullName").Value = QBText(l("ItemRef"), "FullName")
                            rsL.Fields("InvoiceLineDesc").Value = QBText(l, "Desc")
                            rsL.Fields("InvoiceLineQuantity").Value = QBText(l, "Quantity")
                            rsL.Fields("InvoiceLineRate").Value = QBText(l, "Rate")
                            rsL.Fields("InvoiceLineAmount").Value = QBText(l, "Amount")
                            rsL.Fields("InvoiceLineSeqNo").Value = seq
                            rsL.Update()
                        End If
                    Next
                    seq += 1
                End If
            Next
        Next
        rs.Close()
        rsL.Close()
        CN.Close()
        Label1.Text = "Ready..."
    End Sub

    ' the text of a child element of a qbXML record, Nothing where the record lacks it
    Private Shared Function QBText(ByVal node As XmlNode, ByVal name As String) As String
        Return node?.Item(name)?.InnerText
    End Function
End Class
