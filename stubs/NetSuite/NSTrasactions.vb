' Stand-in for NSClient.NSTrasactions, the NetSuite activity and transaction calls (notes,
' e-mail messages, tasks, events, transaction searches, advanced searches and the converters of
' search results to tables) over the local NetSuite file of NSData.
Imports System.IO
Imports NSClient.com.netsuite.webservices

Namespace NSClient

    Public Class NSTrasactions

        ' transaction types as NetSuite names them and as its searches display them
        Private Shared ReadOnly TypeNames As New Dictionary(Of String, String) From {
            {"_salesOrder", "Sales Order"}, {"_invoice", "Invoice"}, {"_cashSale", "Cash Sale"}, {"_estimate", "Quote"},
            {"_opportunity", "Opportunity"}, {"_deposit", "Deposit"}}

        ' a task status text ("Completed", "Not Started", "In Progress") as NetSuite's value
        Friend Shared Function TaskStatus(text As String) As String
            Select Case text
                Case "Completed" : Return "_completed"
                Case "Not Started" : Return "_notStarted"
                Case Else : Return "_inProgress"
            End Select
        End Function

        ' an e-mail message with its file attached, on the contact's record
        Public Shared Function AddContactEmail(nsContactID As String, subject As String, body As String, type As String, activityDate As Object,
                                               filePath As String, email As String) As String
            Dim account = NSData.Field("contacts", nsContactID, "NSAccountID")
            Dim attachment = If(File.Exists(filePath), Convert.ToBase64String(File.ReadAllBytes(filePath)), "")
            Return NSData.Insert("messages", "NSAccountID,Subject,Body,ActivityDate,Type,Email,AccountManager,NSContactID,Attachment",
                                 account, subject, body, activityDate, type, email, NSData.ManagerOf(account), nsContactID, attachment)
        End Function

        Public Shared Function AddContactNote(nsAccountID As String, subject As String, body As String, type As String, activityDate As Object, nsContactID As String) As String
            Return AddNote(nsAccountID, subject, body, type, activityDate, nsContactID, "")
        End Function

        Public Shared Function AddNote(nsAccountID As String, subject As String, body As String, type As String, activityDate As Object,
                                       nsContactID As String, nsOppID As String) As String
            Return NSData.Insert("notes", "NSAccountID,Subject,Body,ActivityDate,Type,AccountManager,NSContactID,NSOppID",
                                 nsAccountID, subject, body, activityDate, type, NSData.ManagerOf(nsAccountID), nsContactID, nsOppID)
        End Function

        ' status is Outlook's task status (0 not started, 1 in progress, 2 complete)
        Public Shared Function AddTaskContact(nsAccountID As String, title As String, message As String, startDate As Object, dueDate As Object,
                                              nsContactID As String, status As Object, complete As Boolean) As String
            Dim text = If(complete OrElse CInt(status) = 2, "Completed", If(CInt(status) = 0, "Not Started", "In Progress"))
            Return NSData.Insert("tasks", "NSAccountID,Title,Message,StartDate,DueDate,NSContactID,Status,CompletedDate",
                                 nsAccountID, title, message, startDate, dueDate, nsContactID, TaskStatus(text), If(complete, CObj(Date.Now), Nothing))
        End Function

        Public Shared Function AddEventContact(nsAccountID As String, title As String, message As String, startDate As Object, endDate As Object,
                                               nsContactID As String, allDay As Object, location As String, timedEvent As Object) As String
            Return NSData.Insert("events", "NSAccountID,Title,Message,StartDate,EndDate,NSContactID,AllDay,Location",
                                 nsAccountID, title, message, startDate, endDate, nsContactID, allDay, location)
        End Function

        ' the customer's transaction of one type not yet linked (its id not in knownIDs) whose
        ' date is nearest to the given one
        Private Shared Function ByCustomer(Of T As {Transaction, New})(type As String, nsAccountID As String, tranDate As Date, knownIDs As String) As T
            Dim r = NSData.Rows("transactions", Function(x) CStr(x("Type")) = type AndAlso Convert.ToString(x("NSAccountID")) = nsAccountID AndAlso
                                                            Not If(knownIDs, "").Contains(CStr(x("NSTXID")))) _
                          .OrderBy(Function(x) Math.Abs((CDate(x("TSDate")) - tranDate).TotalSeconds)).FirstOrDefault()
            If r Is Nothing Then Return Nothing
            Dim tx As New T With {.tranDate = CDate(r("TSDate")), .total = Convert.ToDouble(r("TSAmount")), .status = Convert.ToString(r("TSStatus"))}
            tx.Load(r)
            Return tx
        End Function

        Public Shared Function SearchSOByCustomer(nsAccountID As String, tranDate As Date, knownIDs As String) As SalesOrder
            Return ByCustomer(Of SalesOrder)("_salesOrder", nsAccountID, tranDate, knownIDs)
        End Function

        Public Shared Function SearchInvoiceByCustomer(nsAccountID As String, tranDate As Date, knownIDs As String) As Invoice
            Return ByCustomer(Of Invoice)("_invoice", nsAccountID, tranDate, knownIDs)
        End Function

        Public Shared Function SearchCashReceiptByCustomer(nsAccountID As String, tranDate As Date, knownIDs As String) As CashSale
            Return ByCustomer(Of CashSale)("_cashSale", nsAccountID, tranDate, knownIDs)
        End Function

        Public Shared Function SearchQuoteByCustomer(nsAccountID As String, tranDate As Date, knownIDs As String) As Estimate
            Return ByCustomer(Of Estimate)("_estimate", nsAccountID, tranDate, knownIDs)
        End Function

        ' transactions changed in the last seven days: 0 date, 1 type, 2 amount, 3 status, 4 id, 5 customer
        Public Shared Function SearchTransactionsByDate() As DataTable
            Dim t = NSData.Copy("transactions")
            For Each r In t.Select()
                If IsDBNull(r("Modified")) OrElse CDate(r("Modified")) < Date.Now.AddDays(-7) Then r.Delete()
            Next
            t.AcceptChanges()
            Return t
        End Function

        Public Shared Function SearchCustomersWithAdvSearch(includeInactive As Boolean) As DataTable
            Return NSData.Copy("customers")
        End Function

        Public Shared Function SearchContactsWithAdvSearch() As DataTable
            Return NSData.Copy("contacts")
        End Function

        Public Shared Function SearchOppsWithAdvSearch() As DataTable
            Return NSData.Copy("opportunities")
        End Function

        Public Shared Function SearchNotesWithAdvSearch() As DataTable
            Return NSData.Copy("notes")
        End Function

        Public Shared Function SearchEmailWithAdvSearch() As DataTable
            Return NSData.Copy("messages")
        End Function

        ' transactions with their types as displayed ("Sales Order", "Invoice", …)
        Public Shared Function SearchTransactionsWithAdvSearch() As DataTable
            Dim t = NSData.Copy("transactions")
            For Each r As DataRow In t.Rows
                Dim shown As String = Nothing
                If TypeNames.TryGetValue(Convert.ToString(r("Type")), shown) Then r("Type") = shown
            Next
            Return t
        End Function

        ' the converters give the rows of a search in the search's column layout; all records
        ' come in one page, so moreRecords is False
        Public Shared Function processCustomerSearchResponse(result As SearchResult, ByRef moreRecords As Boolean) As DataTable
            moreRecords = False
            Return NSData.Table(result, "customers")
        End Function

        Public Shared Function processContactSearchResponse(result As SearchResult, ByRef moreRecords As Boolean) As DataTable
            moreRecords = False
            Return NSData.Table(result, "contacts")
        End Function

        Public Shared Function processTaskSearchResponse(result As SearchResult, ByRef moreRecords As Boolean) As DataTable
            moreRecords = False
            Return NSData.Table(result, "tasks")
        End Function

        Public Shared Function processApptSearchResponse(result As SearchResult, ByRef moreRecords As Boolean) As DataTable
            moreRecords = False
            Return NSData.Table(result, "events")
        End Function

        Public Shared Function processSubsidiarySearchResponse(result As SearchResult) As DataTable
            Return NSData.Table(result, "subsidiaries")
        End Function
    End Class
End Namespace
