' Matches Outlook posts in the "NS Transactions" subfolder of Hostfolder to NetSuite web service
' transactions, and runs the timed sync pass. Each check method selects posts that have an
' NSAccountID but no NSTXID. For each one it gathers the NSTXID values of posts with the same
' AccountID and transaction type, and passes them to an NSTrasactions search along with the
' account and the post's received time. A returned transaction's ID, date, total and status are
' written back to the post and saved. The timer handler runs the account, contact, transaction,
' task and appointment searches in a fixed order, with the shared Syncing flag preventing
' overlapping passes.
Imports System.ComponentModel
Imports System.Threading
Imports System.Xml.Serialization
Imports MetroFramework
Imports Microsoft.Office.Interop
Imports NSClient

Partial Public Class Main
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Handles all four transaction kinds in one pass by switching on each post's NSTransaction
    ''' value, so it covers the same ground as CheckSalesOrders, CheckCashReceipts and CheckQuotes
    ''' together, plus invoices.
    ''' </summary>
    Private Sub CheckNSTransactions()
        ' With Resume Next, a failing statement (a missing property, a failed search, a failed
        ' Save) is skipped and the loop goes on to the next post, so one bad item never stops the
        ' pass.
        On Error Resume Next
        Dim sqlCustomers As String
        ' This DASL filter keeps only posts linked to an account (NSAccountID set) that have not
        ' yet been matched to a transaction (NSTXID empty); the GUID is the named-property
        ' namespace Outlook uses for custom properties.
        sqlCustomers = ("@SQL=(Not (""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" Is NULL) And ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTXID"" IS NULL)")

        Dim fItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict(sqlCustomers)
        ' TypeName of an unassigned object is "Nothing", so this leaves the method when the folder
        ' lookup or Restrict produced no collection.
        If TypeName(fItems) = "Nothing" Then
            Exit Sub
        End If
        If fItems.Count > 0 Then
            Dim curItem As Outlook.PostItem = Nothing
            For Each curItem In fItems
                Dim TxList As String = ""
                ' Any NSTransaction value other than the four listed falls through to Case Else
                ' and the post is left untouched.
                Select Case curItem.UserProperties("NSTransaction").Value
                    Case "Sales Order"

                        ' Selects every post for the same AccountID and kind, matched or not,
                        ' including the current post itself.
                        Dim soItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Sales Order'")
                        For Each XItem As Outlook.PostItem In soItems
                            ' IDs are joined with no separator, so posts holding "101" and "205"
                            ' give "101205". A post with no NSTXID, such as the current one, adds
                            ' nothing.
                            TxList = TxList & XItem.UserProperties("NSTXID").Value
                        Next
                        Dim syncme As com.netsuite.webservices.SalesOrder = Nothing
                        ' The search receives the account, the post's ReceivedTime and the ID
                        ' list; when it returns Nothing the post stays unmatched and is retried on
                        ' a later pass.
                        syncme = NSTrasactions.SearchSOByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                        If TypeName(syncme) <> "Nothing" Then
                            ' Once NSTXID is filled and saved, the post no longer satisfies the
                            ' NSTXID IS NULL filter, so later passes skip it and its ID joins the
                            ' list for its siblings.
                            curItem.UserProperties("NSTXID").Value = syncme.internalId
                            curItem.UserProperties("TSDate").Value = syncme.tranDate
                            curItem.UserProperties("TSAmount").Value = syncme.total
                            curItem.UserProperties("TSStatus").Value = syncme.status
                            curItem.Save()
                        End If

                    ' Same steps as the sales order branch, but with Invoice items and
                    ' SearchInvoiceByCustomer.
                    Case "Invoice"
                        Dim invItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Invoice'")
                        For Each XItem As Outlook.PostItem In invItems
                            TxList = TxList & XItem.UserProperties("NSTXID").Value
                        Next
                        Dim syncme As com.netsuite.webservices.Invoice = Nothing
                        syncme = NSTrasactions.SearchInvoiceByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                        If TypeName(syncme) <> "Nothing" Then
                            curItem.UserProperties("NSTXID").Value = syncme.internalId
                            curItem.UserProperties("TSDate").Value = syncme.tranDate
                            curItem.UserProperties("TSAmount").Value = syncme.total
                            curItem.UserProperties("TSStatus").Value = syncme.status
                            curItem.Save()
                        End If
                    ' Cash Sale posts go through SearchCashReceiptByCustomer and return a CashSale
                    ' object.
                    Case "Cash Sale"
                        Dim inReceipts As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Cash Sale'")
                        For Each XItem As Outlook.PostItem In inReceipts
                            TxList = TxList & XItem.UserProperties("NSTXID").Value
                        Next
                        Dim syncme As com.netsuite.webservices.CashSale = Nothing
                        syncme = NSTrasactions.SearchCashReceiptByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                        If TypeName(syncme) <> "Nothing" Then
                            curItem.UserProperties("NSTXID").Value = syncme.internalId
                            curItem.UserProperties("TSDate").Value = syncme.tranDate
                            curItem.UserProperties("TSAmount").Value = syncme.total
                            curItem.UserProperties("TSStatus").Value = syncme.status
                            curItem.Save()
                        End If
                    ' Quote posts are looked up as Estimate records through SearchQuoteByCustomer.
                    Case "Quote"
                        Dim inEstimate As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Quote'")
                        For Each XItem As Outlook.PostItem In inEstimate
                            TxList = TxList & XItem.UserProperties("NSTXID").Value
                        Next
                        Dim syncme As com.netsuite.webservices.Estimate = Nothing
                        syncme = NSTrasactions.SearchQuoteByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                        If TypeName(syncme) <> "Nothing" Then
                            curItem.UserProperties("NSTXID").Value = syncme.internalId
                            curItem.UserProperties("TSDate").Value = syncme.tranDate
                            curItem.UserProperties("TSAmount").Value = syncme.total
                            curItem.UserProperties("TSStatus").Value = syncme.status
                            curItem.Save()
                        End If
                    ' Left empty so that unknown kinds are ignored rather than raising an error.
                    Case Else
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs the cash sale search for every unmatched post in the folder whose
    ''' NSTransaction value is Cash Sale.
    ''' </summary>
    Private Sub CheckCashReceipts()
        On Error Resume Next
        Dim sqlCustomers As String
        sqlCustomers = ("@SQL=(Not (""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" Is NULL) And ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTXID"" IS NULL)")

        Dim fItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict(sqlCustomers)
        If TypeName(fItems) = "Nothing" Then
            Exit Sub
        End If
        If fItems.Count > 0 Then
            Dim curItem As Outlook.PostItem = Nothing
            For Each curItem In fItems
                If curItem.UserProperties("NSTransaction").Value <> "Cash Sale" Then Continue For
                Dim TxList As String = ""
                Dim inReceipts As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Cash Sale'")
                For Each XItem As Outlook.PostItem In inReceipts
                    TxList = TxList & XItem.UserProperties("NSTXID").Value
                Next
                Dim syncme As com.netsuite.webservices.CashSale = Nothing
                ' This is the same call as the Cash Sale branch of CheckNSTransactions; whichever
                ' method matches a post first sets NSTXID, so the other one no longer selects it.
                syncme = NSTrasactions.SearchCashReceiptByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                If TypeName(syncme) <> "Nothing" Then
                    curItem.UserProperties("NSTXID").Value = syncme.internalId
                    curItem.UserProperties("TSDate").Value = syncme.tranDate
                    curItem.UserProperties("TSAmount").Value = syncme.total
                    curItem.UserProperties("TSStatus").Value = syncme.status
                    curItem.Save()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Runs the quote search for every unmatched post in the folder whose
    ''' NSTransaction value is Quote.
    ''' </summary>
    Private Sub CheckQuotes()
        On Error Resume Next
        Dim sqlCustomers As String
        sqlCustomers = ("@SQL=(Not (""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" Is NULL) And ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTXID"" IS NULL)")

        Dim fItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict(sqlCustomers)
        If TypeName(fItems) = "Nothing" Then
            Exit Sub
        End If
        If fItems.Count > 0 Then
            Dim curItem As Outlook.PostItem = Nothing
            For Each curItem In fItems
                If curItem.UserProperties("NSTransaction").Value <> "Quote" Then Continue For
                Dim TxList As String = ""
                Dim inEstimate As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Quote'")
                For Each XItem As Outlook.PostItem In inEstimate
                    TxList = TxList & XItem.UserProperties("NSTXID").Value
                Next
                Dim syncme As com.netsuite.webservices.Estimate = Nothing
                ' Results are written to the same four user properties as in every other branch,
                ' so all kinds share one layout on the post.
                syncme = NSTrasactions.SearchQuoteByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                If TypeName(syncme) <> "Nothing" Then
                    curItem.UserProperties("NSTXID").Value = syncme.internalId
                    curItem.UserProperties("TSDate").Value = syncme.tranDate
                    curItem.UserProperties("TSAmount").Value = syncme.total
                    curItem.UserProperties("TSStatus").Value = syncme.status
                    curItem.Save()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Unlike CheckCashReceipts and CheckQuotes, this method never tests NSTransaction, so every
    ''' unmatched post, whatever its kind, goes through the sales order search and can be stamped
    ''' with a sales order.
    ''' </summary>
    Private Sub CheckSalesOrders()
        On Error Resume Next

        ' Err.Description here holds whatever error text is still pending when the method starts,
        ' since nothing clears Err first.
        CheckOutlook(Err.Description)
        Dim sqlCustomers As String
        sqlCustomers = ("@SQL=(Not (""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" Is NULL) And ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTXID"" IS NULL)")

        Dim fItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict(sqlCustomers)
        If TypeName(fItems) = "Nothing" Then
            Exit Sub
        End If
        If fItems.Count > 0 Then
            CheckOutlook(Err.Description)
            Dim curItem As Outlook.PostItem = Nothing
            For Each curItem In fItems
                Dim TxList As String = ""
                Dim soItems As Outlook.Items = Hostfolder.Folders.Item("NS Transactions").Items.Restrict("[AccountID]='" & curItem.UserProperties("AccountID").Value & "' And [NSTransaction] ='Sales Order'")
                For Each XItem As Outlook.PostItem In soItems
                    TxList = TxList & XItem.UserProperties("NSTXID").Value
                Next
                Dim syncme As com.netsuite.webservices.SalesOrder = Nothing
                syncme = NSTrasactions.SearchSOByCustomer(curItem.UserProperties("NSAccountID").Value, curItem.ReceivedTime, TxList)
                If TypeName(syncme) <> "Nothing" Then
                    curItem.UserProperties("NSTXID").Value = syncme.internalId
                    curItem.UserProperties("TSDate").Value = syncme.tranDate
                    curItem.UserProperties("TSAmount").Value = syncme.total
                    curItem.UserProperties("TSStatus").Value = syncme.status
                    curItem.Save()
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Opens the default NSImport form instance and minimizes the main window; the locally created
    ''' NSImport object is not the one shown.
    ''' </summary>
    Private Sub Addme_Click(sender As Object, e As EventArgs) Handles Addme.Click
        CheckOutlook(Err.Description)
        Dim newus As New NSImport
        NSImport.Show()
        Me.WindowState = FormWindowState.Minimized
    End Sub
    ''' <summary>
    ''' Runs one full sync pass per tick, setting ProcessText before each stage and calling Refresh
    ''' and DoEvents so the label repaints while the long searches run on the UI thread.
    ''' </summary>
    Private Sub CheckAllItemsTimer_Tick(sender As Object, e As EventArgs) Handles CheckChangedItemsTimer.Tick
        On Error Resume Next
        ' DoEvents can let another Tick fire while a pass is still running; the Syncing flag turns
        ' that nested tick into a no-op instead of starting a second, overlapping pass.
        If Syncing Then Exit Sub
        Syncing = True

        ProcessText.Text = ("Checking Changed Items " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        ' Clearing Err before each stage means each CheckOutlook call sees only the error, if any,
        ' left by the search that ran just before it.
        Err.Clear()
        CheckOutlook(" Check All Items " & Err.Description)
        Err.Clear()
        ProcessText.Text = ("Checking Accounts " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        SearchOutlookAccounts()
        CheckOutlook(" Check Contacts " & Err.Description)
        Err.Clear()
        ProcessText.Text = ("Checking Contacts " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        SearchOutlookContacts()

        CheckOutlook(" Check Transactions" & Err.Description)
        Err.Clear()
        ProcessText.Text = ("Checking Transactions " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        SearchOutlookTransactions()
        CheckOutlook(" Check Accounts " & Err.Description)

        Err.Clear()
        ProcessText.Text = ("Checking Tasks " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        SearchTasks()

        CheckOutlook(" Check Tasks and Appointments " & Err.Description)
        ProcessText.Text = ("Checking Appointments " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        SearchAppts()
        ProcessText.Text = ("Ready ... " & Now())
        ProcessText.Refresh()
        Application.DoEvents()
        ' Resume Next keeps any error from leaving the handler early, so this reset is always
        ' reached and the next tick can run.
        Syncing = False
    End Sub
End Class
