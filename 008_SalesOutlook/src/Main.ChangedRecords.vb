' Keeps Outlook account, contact and transaction items in step with NetSuite records. The account
' and contact passes first gather the IDs of Outlook items changed in the last seven days, fetch
' the matching NetSuite rows in one search, then compare fields item by item. They push the
' Outlook values back through NSEntity when a field differs and the Outlook edit is newer. The
' transaction pass runs the other way: it reads NetSuite transactions into a DataTable and creates
' or updates post items under Hostfolder. Every pass runs under On Error Resume Next, so a failing
' statement is skipped and the loop continues.
Imports Microsoft.Office.Interop
Imports NSClient
Imports NSClient.com.netsuite.webservices
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports MetroFramework
Imports System.Runtime.InteropServices
Partial Public Class Main
    Inherits MetroFramework.Forms.MetroForm

    '********************************************************************************************************
    '--find all changed accounts

    Public Sub SearchOutlookAccounts()
        ' With errors resumed, a failed property read leaves its variable at its old or default
        ' value, and the loop goes on with the next statement.
        On Error Resume Next
        ' DASL filter: the item must carry the NSAccountID named property and must have been
        ' modified within the last seven days.
        Dim strCriteria As String = "@SQL=((NOT(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" IS NULL) AND %last7days(""DAV:getlastmodified"")%))"
        Dim Entries As Outlook.Items = Hostfolder.Items.Restrict(strCriteria)
        ' Sized to the restricted count so that each matching item fills one slot in a single
        ' batched NetSuite lookup.
        Dim Ids(Entries.Count - 1) As String
        Dim idx As Integer = 0

        For Each MyItem In Entries
            Dim nsid As String = MyItem.UserProperties("NSAccountID").Value
            Ids(idx) = nsid
            idx += 1
        Next

        'need to pass an array of ids here...
        Dim MoreRecords As Boolean = False
        ' One search for all collected IDs, so the per-item loop below only filters this local
        ' table.
        Dim results As SearchResult = NSEntity.GetCustomerByIdentityID(Ids)
        Dim NScustomers As DataTable = NSTrasactions.processCustomerSearchResponse(results, MoreRecords)

        ' TypeName returns "Nothing" for a null reference, so no table means there is nothing to
        ' compare.
        If TypeName(NScustomers) = "Nothing" Then Exit Sub

        For Each MyItem In Entries
            ' Passes the description of the most recent error, if any, to CheckOutlook on each
            ' item.
            CheckOutlook(Err.Description)

            Dim NSCustrows() As DataRow
            ' Row filter for DataTable.Select; the ID is quote-escaped so a single quote cannot
            ' end the literal early.
            Dim nscust As String = "NetSuiteID = '" & QuoteFilterValue(MyItem.UserProperties("NSAccountID").Value) & "'"
            Dim NSCustrow As DataRow
            Dim rAddress As String = ""
            Dim rCity As String = ""
            Dim rState As String = ""
            Dim rZip As String = ""
            Dim fields() As String
            Dim astreet As String = ""
            Dim aphone As String = ""
            Dim aStatus As String = ""

            NSCustrows = NScustomers.Select(nscust)
            For Each NSCustrow In NSCustrows
                Dim NsModified As Date
                NsModified = NSCustrow.Item("Modified")
                ' A 15-minute margin: with NetSuite modified at 10:00, an Outlook edit at 10:10 is
                ' skipped (10:15 > 10:10), while one at 10:20 is compared.
                NsModified = NsModified.AddMinutes(15)
                If NsModified <= MyItem.LastModificationTime Then
                    ' MoreRecords is reused here as a per-row change flag; any differing field
                    ' sets it.
                    If NSCustrow.Item("Company") <> MyItem.UserProperties("Account Name").Value Then
                        MoreRecords = True
                    End If

                    'need to compare the status fields
                    aStatus = ""
                    ' The checks run in order and later matches overwrite earlier ones, so a
                    ' status containing both "LEAD" and "CUSTOMER" ends up as "Customer".
                    If InStr(UCase(NSCustrow.Item("Status")), "PROSPECT") > 0 Then aStatus = "Prospect"
                    If InStr(UCase(NSCustrow.Item("Status")), "LEAD") > 0 Then aStatus = "Lead"
                    If InStr(UCase(NSCustrow.Item("Status")), "CUSTOMER") > 0 Then aStatus = "Customer"
                    If aStatus <> "" Then
                        ' An Outlook status other than the one NetSuite's status stands for
                        ' marks the account for an update.
                        If MyItem.UserProperties("Account Status").Value <> aStatus Then
                            MoreRecords = True
                        End If
                    End If

                    'need to compare the phone number - only the first seven characters are used
                    aphone = ""
                    ' Reset before the read, so a failed read under error resumption leaves an
                    ' empty value instead of the previous item's phone.
                    aphone = MyItem.UserProperties("AccountPhone").Value
                    ' Only the first 7 characters are kept, e.g. "555-123-4567" becomes "555-123".
                    ' That prefix is then compared with the same prefix of the ERP phone.
                    If Len(aphone) > 7 Then aphone = Mid(aphone, 1, 7)
                    If aphone <> "" Then
                        ' An empty Outlook phone skips the comparison entirely, so a blank phone
                        ' never marks the account for an update.
                        If Mid(NSCustrow.Item("Phone"), 1, 7) <> aphone Then MoreRecords = True
                    End If

                    'need to build the address and compare
                    fields = Split(NSCustrow.Item("Address"), "<br>", -1, CompareMethod.Text)
                    If NSCustrow.Item("Address") = "" Then
                        rAddress = ""
                        rCity = ""
                        rState = ""
                        rZip = ""
                    Else
                        ' Example: "X<br>12 Main St<br>Springfield IL 62701" gives street "12 Main
                        ' St", city "Springfield", state "IL" and zip "62701".
                        rAddress = fields(1)
                        Dim s As String() = Split(fields(2), " ")
                        rCity = s(0)
                        rState = s(1)
                        rZip = s(2)
                    End If
                    ' Trimmed and stripped of CRLF so a multi-line Outlook street compares against
                    ' the single-line NetSuite street.
                    astreet = Trim(MyItem.UserProperties("AccountAddress1").Value)
                    astreet = Replace(astreet, vbCrLf, "")
                    If rAddress <> astreet Then MoreRecords = True
                    If rCity <> MyItem.UserProperties("AccountCity").Value Then MoreRecords = True
                    If rState <> MyItem.UserProperties("AccountState").Value Then MoreRecords = True
                    If rZip <> MyItem.UserProperties("Accountzip").Value Then MoreRecords = True

                    Dim atype As String = ""
                    If MoreRecords = True Then
                        'update the single record
                        CheckOutlook(Err.Description)
                        ' Outlook is the source here: all Outlook values are written to NetSuite,
                        ' not only the differing ones.
                        NSEntity.UpdateCustomerSingle(MyItem.UserProperties("NSAccountID").Value,
                        MyItem.UserProperties("Account Name").Value,
                        MyItem.UserProperties("AccountAddress1").Value,
                        MyItem.UserProperties("AccountCity").Value,
                        MyItem.UserProperties("AccountState").Value,
                        MyItem.UserProperties("Accountzip").Value,
                        MyItem.UserProperties("AccountCountry").Value,
                        MyItem.UserProperties("AccountPhone").Value,
                        MyItem.UserProperties("Account Status").Value)
                        ' Cleared so the next row or item starts with no pending change.
                        MoreRecords = False
                    End If
                End If
            Next

        Next

    End Sub
    '****************************************************************************************************
    'find all updated contact changes
    Public Sub SearchOutlookContacts()
        On Error Resume Next

        CheckOutlook(Err.Description)

        'get all changed contacts

        '****************************************
        'first gather all NSContactIDs in an array format - in order to get multiple records by ID in NS
        'then check for each record

        Dim strCriteria As String = "@SQL=((NOT(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSContactID"" IS NULL) AND %last7days(""DAV:getlastmodified"")%))"
        ' Contacts live in the "Account Contacts" subfolder of Hostfolder and use the NSContactID
        ' property instead of NSAccountID.
        Dim Entries As Outlook.Items = Hostfolder.Folders("Account Contacts").Items.Restrict(strCriteria)
        Dim Ids(Entries.Count - 1) As String

        Dim MyItem As Outlook.ContactItem
        Dim idx As Integer = 0
        Dim PRcount As Integer = 1

        For Each MyItem In Entries
            ' The progress label plus DoEvents keep the form repainting during a long loop over
            ' Outlook items.
            ProcessText.Text = "Checking Contacts " & PRcount & " of " & Entries.Count
            ProcessText.Refresh()
            PRcount += 1
            System.Windows.Forms.Application.DoEvents()
            CheckOutlook(Err.Description)
            Dim nsid As String = MyItem.UserProperties("NSContactID").Value
            Ids(idx) = nsid
            idx += 1
        Next

        'need to pass an array of ids here...
        Dim MoreRecords As Boolean = False
        Dim results As SearchResult = NSEntity.GetContactByIdentityID(Ids)
        ' Builds a local table from the search result; the per-contact loop below filters it by
        ' NetSuiteID.
        Dim NScontacts As DataTable = NSTrasactions.processContactSearchResponse(results, MoreRecords)

        Dim NSContactRows() As DataRow
        Dim NSContactItem As DataRow


        For Each MyItem In Entries
            ProcessText.Text = "Updating Contact " & MyItem.subject
            ProcessText.Refresh()
            System.Windows.Forms.Application.DoEvents()

            ' Same quote-escaped row filter as in the account pass, keyed on the contact's
            ' NetSuite ID.
            Dim nscontact As String = "NetSuiteID = '" & QuoteFilterValue(MyItem.UserProperties("NSContactID").Value) & "'"
            CheckOutlook(Err.Description)
            NSContactRows = NScontacts.Select(nscontact)
            For Each NSContactItem In NSContactRows
                CheckOutlook(Err.Description)
                Dim NsModified As Date
                NsModified = NSContactItem.Item("Modified")
                NsModified = NsModified.AddMinutes(15)
                ' Same 15-minute margin as accounts: the Outlook edit must be at least 15 minutes
                ' newer than the NetSuite change before fields are compared.
                If NsModified <= MyItem.LastModificationTime Then
                    If NSContactItem.Item("FirstName") <> MyItem.FirstName Then MoreRecords = True
                    If NSContactItem.Item("LastName") <> MyItem.LastName Then MoreRecords = True
                    If NSContactItem.Item("Company") <> MyItem.UserProperties("Account Name").Value Then MoreRecords = True
                    If NSContactItem.Item("Phone") <> MyItem.BusinessTelephoneNumber Then MoreRecords = True
                    If NSContactItem.Item("MobilePhone") <> MyItem.MobileTelephoneNumber Then MoreRecords = True
                    If NSContactItem.Item("Street") <> MyItem.BusinessAddressStreet Then MoreRecords = True
                    If NSContactItem.Item("city") <> MyItem.BusinessAddressCity Then MoreRecords = True
                    If NSContactItem.Item("state") <> MyItem.BusinessAddressState Then MoreRecords = True
                    If NSContactItem.Item("zip") <> MyItem.BusinessAddressPostalCode Then MoreRecords = True
                    If NSContactItem.Item("Country") <> MyItem.BusinessAddressCountry Then MoreRecords = True
                End If
            Next

            ' Tested once per contact after all its rows, so several matching rows trigger a
            ' single update.
            If MoreRecords = True Then
                'update the single record
                CheckOutlook(Err.Description)
                ' Sends the full set of Outlook contact fields, including the email address, which
                ' is not part of the comparison above.
                NSEntity.UpdateContactSingle(MyItem.UserProperties("NSContactID").Value,
                MyItem.UserProperties("Account Name").Value,
                MyItem.BusinessAddressStreet,
                MyItem.BusinessAddressCity,
                MyItem.BusinessAddressState,
                MyItem.BusinessAddressPostalCode,
                MyItem.BusinessAddressCountry,
                MyItem.BusinessTelephoneNumber,
                MyItem.Email1Address,
                MyItem.FirstName,
                MyItem.LastName,
                MyItem.MobileTelephoneNumber)
                ' Reset so the next contact is judged only on its own fields.
                MoreRecords = False
            End If
        Next

    End Sub
    '****************************************************************
    'function to generate a unique OppID
    Public Function GenerateID() As String
        ' Wrapped in braces, giving a 38-character string: 36 GUID characters plus two braces.
        Dim IDvalue As Guid = Guid.NewGuid()
        Return "{" & IDvalue.ToString() & "}"
    End Function

    '****************************************************************
    'escape a value for use inside a quoted filter string
    Private Function QuoteFilterValue(ByVal value As Object) As String
        ' Concatenating with "" turns Nothing into an empty string; each single quote is then
        ' doubled, so "O'Brien" becomes "O''Brien" inside a '...' literal.
        Return Replace(CStr(value & ""), "'", "''")
    End Function

    '****************************************************************
    'function to update the associated transactions
    Public Sub SearchOutlookTransactions()
        On Error Resume Next

        Dim MoreRecords As Boolean = False
        ' Columns are read by position below: 0 date, 1 type code, 2 amount, 3 status, 4
        ' transaction ID, 5 account ID.
        Dim RecordsOut As DataTable = NSTrasactions.SearchTransactionsByDate()
        If TypeName(RecordsOut) = "Nothing" Then Exit Sub
        Dim RecordsData() As DataRow = RecordsOut.Select
        Dim RecordItem As DataRow
        For Each RecordItem In RecordsData
            ' Looks for an existing transaction post carrying this NetSuite transaction ID.
            Dim nstranid As String = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSTXID"" = '" & QuoteFilterValue(RecordItem.ItemArray(4)) & "')"
            Dim tpost As Outlook.PostItem = Nothing
            tpost = Hostfolder.Folders("NS Transactions").Items.Find(nstranid)
            If TypeName(tpost) = "Nothing" Then
                'find the corresponding account and add the named item
                nstranid = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" = '" & QuoteFilterValue(RecordItem.ItemArray(5)) & "')"
                ' A new transaction is created only when its account item exists in Hostfolder,
                ' because the account supplies name, team and manager values.
                Dim customeritem As Outlook.PostItem = Hostfolder.Items.Find(nstranid)

                If TypeName(customeritem) <> "Nothing" Then
                    ' Created with the custom message class so the item uses the NSTransaction
                    ' form and its user properties.
                    tpost = CType(Hostfolder.Folders("NS Transactions").Items.Add("IPM.Post.NSTransaction"), Outlook.PostItem)
                    If TypeName(tpost) <> "Nothing" Then
                        'for opportunities we need to create an opportunity record
                        Dim RecType As String = ""
                        Select Case RecordItem.ItemArray(1)
                            Case "_estimate" : RecType = "Quote"
                            Case "_salesOrder" : RecType = "Sales Order"
                            Case "_opportunity"
                                RecType = "Opportunity"
                                ' An opportunity is matched against the Opportunities folder by
                                ' NSOppID instead of NSTXID.
                                nstranid = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSOppID"" = '" & QuoteFilterValue(RecordItem.ItemArray(4)) & "')"
                                Dim Opppost As Outlook.PostItem = Hostfolder.Folders("Opportunities").Items.Find(nstranid)
                                If TypeName(Opppost) = "Nothing" Then
                                    ' tpost is pointed at the new opportunity item, so the shared
                                    ' fields written below land on it and it is saved there.
                                    tpost = Nothing
                                    tpost = CType(Hostfolder.Folders("Opportunities").Items.Add("IPM.Post.Opportunity"), Outlook.PostItem)
                                    ' Gets a fresh braced GUID as its local OppID, separate from
                                    ' the NetSuite ID stored next.
                                    tpost.UserProperties("OppID").Value = GenerateID()
                                    tpost.UserProperties("NSOppID").Value = RecordItem.ItemArray(4)
                                    tpost.UserProperties("Opportunity Name").Value = customeritem.UserProperties("Account Name").Value
                                    tpost.UserProperties("Expected Close Date").Value = RecordItem.ItemArray(0)
                                    tpost.UserProperties("Opportunity Status").Value = RecordItem.ItemArray(3)
                                    tpost.UserProperties("TotalPurchase").Value = CDbl(RecordItem.ItemArray(2))
                                Else
                                    'update the opportunity if the status or amount has changed
                                    If Opppost.UserProperties("Opportunity Status").Value <> RecordItem.ItemArray(3) Or Opppost.UserProperties("TotalPurchase").Value <> CDbl(RecordItem.ItemArray(2)) Then
                                        Opppost.UserProperties("Opportunity Status").Value = RecordItem.ItemArray(3)
                                        Opppost.UserProperties("TotalPurchase").Value = CDbl(RecordItem.ItemArray(2))
                                        Opppost.Save()
                                    End If
                                End If
                            Case "_deposit" : RecType = "Deposit"
                            Case "_invoice" : RecType = "Invoice"
                            Case "_cashSale" : RecType = "Cash Sale"
                            ' An unmapped type code is stored unchanged as the transaction label.
                            Case Else : RecType = RecordItem.ItemArray(1)
                        End Select
                        tpost.UserProperties("NSAccountID").Value = RecordItem.ItemArray(5)
                        tpost.UserProperties("NSTXID").Value = RecordItem.ItemArray(4)
                        tpost.UserProperties("TSDate").Value = RecordItem.ItemArray(0)
                        tpost.UserProperties("TSStatus").Value = RecordItem.ItemArray(3)
                        tpost.UserProperties("TSAmount").Value = RecordItem.ItemArray(2)
                        tpost.UserProperties("Account Name").Value = customeritem.UserProperties("Account Name").Value
                        ' These copies tie the post to its account's local ID, alignment, team and
                        ' manager for grouping in Outlook.
                        tpost.UserProperties("AccountID").Value = customeritem.UserProperties("AccountID").Value
                        tpost.UserProperties("Alignment").Value = customeritem.UserProperties("Alignment").Value
                        tpost.UserProperties("Team").Value = customeritem.UserProperties("Team").Value
                        tpost.UserProperties("Account Manager").Value = customeritem.UserProperties("Account Manager").Value
                        tpost.UserProperties("NSTransaction").Value = RecType
                        tpost.Save()
                    End If
                End If
            Else
                'need to compare the status and amount fields
                If tpost.UserProperties("TSStatus").Value <> RecordItem.ItemArray(3) Or tpost.UserProperties("TSAmount").Value <> RecordItem.ItemArray(2) Then
                    tpost.UserProperties("TSStatus").Value = RecordItem.ItemArray(3)
                    tpost.UserProperties("TSAmount").Value = RecordItem.ItemArray(2)
                    If RecordItem.ItemArray(1) = "_opportunity" Then
                        nstranid = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSOppID"" = '" & QuoteFilterValue(RecordItem.ItemArray(4)) & "')"
                        ' Keeps the matching opportunity item in step with its transaction post.
                        Dim Opppost As Outlook.PostItem = Hostfolder.Folders("Opportunities").Items.Find(nstranid)
                        Opppost.UserProperties("Opportunity Status").Value = RecordItem.ItemArray(3)
                        Opppost.UserProperties("TotalPurchase").Value = CDbl(RecordItem.ItemArray(2))
                        Opppost.Save()
                    End If
                End If
                ' Saved even when no field changed.
                tpost.Save()

            End If

        Next

    End Sub

End Class
