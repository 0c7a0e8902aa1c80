' Imports records returned by the NSTrasactions searches into an Outlook folder tree as custom
' post items and contact items. On load, the form reads a user name, a folder ID and a store ID
' from a per-user registry key and opens the host folder. The Import button then runs six
' importers in a fixed order. Accounts go directly into the host folder, and each later importer
' links its rows to an item created earlier: contacts, opportunities, transactions and notes find
' their parent account post by NSAccountID, while emails find their contact by address. Each
' importer skips a row whose source ID is already stored on an existing item, so a repeated run
' adds items only for rows with IDs it has not seen.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports NSClient

''' <summary>
''' MyItems is a checkbox that limits the import to the current user's records. MetroLabel1 shows
''' progress and is repainted with Refresh after each change, because the whole import runs inside
''' the click handler on the UI thread.
''' </summary>
Public Class NSImport

    ''' <summary>
    ''' Created on load. Every folder lookup goes through its Session.
    ''' </summary>
    Public Olapp As Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' Entry ID of the host folder, read from the registry and passed together with StoreID to
    ''' GetFolderFromID.
    ''' </summary>
    Public folderID As String
    ''' <summary>
    ''' A registry value that is missing becomes an empty string here, because Convert.ToString
    ''' turns Nothing into "".
    ''' </summary>
    Public StoreID As String
    ''' <summary>
    ''' Root of the import tree. Account posts live directly in it, and its subfolders "Account
    ''' Contacts", "Opportunities", "Notes" and "NS Transactions" hold the child items.
    ''' </summary>
    Public Hostfolder As Microsoft.Office.Interop.Outlook.Folder
    ''' <summary>
    ''' Scratch reference shared by the importers. It holds both the result of the existing-item
    ''' lookup and the newly added item, so each loop resets it before calling Find.
    ''' </summary>
    Public MyItem As Microsoft.Office.Interop.Outlook.PostItem
    ''' <summary>
    ''' Used by GetContacts for the contact it creates and by GetEmail for the contact found by
    ''' address.
    ''' </summary>
    Public myContact As Microsoft.Office.Interop.Outlook.ContactItem
    ''' <summary>
    ''' Opened in Load and kept for the form's lifetime.
    ''' </summary>
    Dim Masterkey As RegistryKey
    ''' <summary>
    ''' Current user's name. When MyItems is checked, it is compared with the AccountManager column
    ''' and with the "Account Manager" property. It is also shown in MyName.
    ''' </summary>
    Dim WhoAmI As String = ""

    ''' <summary>
    ''' CreateSubKey opens the key or creates it if it is absent, so on a first run the reads below
    ''' return Nothing instead of failing.
    ''' </summary>
    Private Sub NSImport_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Olapp = New Microsoft.Office.Interop.Outlook.Application

        Masterkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")

        folderID = Convert.ToString(Masterkey.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(Masterkey.GetValue("SalesOutlookStoreID"))
        WhoAmI = Convert.ToString(Masterkey.GetValue("UserName"))

        MyName.Text = WhoAmI
        ' Hostfolder must be set before any importer runs, because each one reads it or its
        ' subfolders directly.
        Hostfolder = Olapp.Session.GetFolderFromID(folderID, StoreID)
    End Sub

    ''' <summary>
    ''' The order matters. Contacts, opportunities, transactions and notes look up account posts
    ''' that GetAccounts creates, and GetEmail looks up contacts that GetContacts creates, so
    ''' running them in another order would skip rows whose parent does not exist yet.
    ''' </summary>
    Private Sub Import_Click(sender As System.Object, e As System.EventArgs) Handles Import.Click
        ' Each importer also sets its own Resume Next, so a failing statement is skipped and the
        ' remaining importers still run.
        On Error Resume Next
        MetroLabel1.Text = "Searching NetSuite - Please Wait..."
        Refresh()
        GetAccounts()
        GetContacts()
        GetOpps()
        GetTransactions()
        GetNotes()
        GetEmail()
        MetroLabel1.Text = "Import Finished"
        Refresh()
    End Sub

    ''' <summary>
    ''' Creates one account post in the host folder for each search row whose column 6 value is not
    ''' yet stored as NSAccountID on an existing post. It parses the row's address column into
    ''' street, city, state, zip and country before writing.
    ''' </summary>
    Public Sub GetAccounts()
        On Error Resume Next
        checkoutlook(Err.Description)
        MetroLabel1.Text = "Searching NetSuite - Please Wait..."
        Refresh()
        Dim MyAcctSearchResults As System.Data.DataTable

        Dim CustomerRows As System.Data.DataRow

        ' DataTable filter expression. Doubling single quotes keeps a name such as O'Neil valid:
        ' the filter becomes AccountManager = 'O''Neil'.
        Dim myexpr As String = "AccountManager = '" & Replace(WhoAmI, "'", "''") & "'"

        ' A result of Nothing means there is no table to import. The method then returns with the
        ' label still showing the search message.
        MyAcctSearchResults = NSTrasactions.SearchCustomersWithAdvSearch(False)
        If TypeName(MyAcctSearchResults) = "Nothing" Then Exit Sub
        Dim MyRows() As System.Data.DataRow
        ' When MyItems is checked, only rows whose AccountManager column equals WhoAmI are
        ' iterated. Otherwise every row is iterated.
        If MyItems.Checked = True Then
            MyRows = MyAcctSearchResults.Select(myexpr)
        Else
            MyRows = MyAcctSearchResults.Select()
        End If

        For Each CustomerRows In MyRows
            checkoutlook(Err.Description)
            MetroLabel1.Text = "Searching " & CustomerRows(0)
            Refresh()
            ' Under Resume Next, a Find that raises leaves the variable unchanged. Clearing it
            ' first makes a failed lookup count as "not found" instead of reusing the previous
            ' row's item.
            MyItem = Nothing

            Dim SKey As String
            SKey = Guid.NewGuid.ToString

            MyItem = Nothing

            ' Items.Find on the user property returns Nothing when no post carries this
            ' NSAccountID, and Nothing is the only case that creates an item.
            MyItem = Hostfolder.Items.Find("[NSAccountID] ='" & CustomerRows(6) & "'")

            If TypeName(MyItem) = "Nothing" Then

                MetroLabel1.Text = "Creating " & CustomerRows(0)
                Refresh()
                ' The address arrives as segments joined by "<br>". For example, "Acme<br>1 Main
                ' St<br>Springfield IL 62701" gives three segments (UBound 2): the street is "1
                ' Main St" and the last line splits into the tokens Springfield, IL and 62701.
                Dim Data() As String = Split(CustomerRows(2), "<br>")
                Dim Addr() As String

                Dim Street As String = ""
                Dim MyCity As String = ""
                Dim MyState As String = ""
                Dim MyZip As String = ""
                Dim MyCountry As String = ""

                ' The first segment is never used. With three or four segments the street is
                ' segment 1 and the city line is segment 2 (a fourth segment is ignored). With
                ' five segments the street joins segments 1 and 2, the city line is segment 3 and
                ' the country is segment 4.
                Select Case UBound(Data)
                    Case 2
                        Addr = Split(Data(2), " ")
                        Street = Data(1)
                        ' City, state and zip are filled only when the city line has at least
                        ' three space-separated tokens. Only the first three tokens are used, and
                        ' a shorter line leaves all three blank.
                        If UBound(Addr) >= 2 Then
                            MyCity = Addr(0)
                            MyState = Addr(1)
                            MyZip = Addr(2)
                        End If
                    Case 3
                        Addr = Split(Data(2), " ")
                        Street = Data(1)
                        If UBound(Addr) >= 2 Then
                            MyCity = Addr(0)
                            MyState = Addr(1)
                            MyZip = Addr(2)
                        End If
                    Case 4
                        Addr = Split(Data(3), " ")
                        Street = Data(1) & " " & Data(2)
                        If UBound(Addr) >= 2 Then
                            MyCity = Addr(0)
                            MyState = Addr(1)
                            MyZip = Addr(2)
                        End If
                        MyCountry = Data(4)
                    ' Fewer than three or more than five segments leave every address field as an
                    ' empty string.
                    Case Else

                End Select

                ' Rows were already filtered by AccountManager, and this check on column 4 guards
                ' the same condition. Only rows that pass it create an item, with Account Manager
                ' and Team set to WhoAmI.
                If MyItems.Checked = True Then
                    If CustomerRows(4) = WhoAmI Then
                        MyItem = Hostfolder.Items.Add("IPM.Post.SalesOutlook_2000")
                        MyItem.UserProperties("Account Name").Value = CustomerRows(0)
                        MyItem.Subject = CustomerRows(0)
                        ' A fresh GUID becomes the local AccountID. The child importers copy it
                        ' from this post into their items to link them to the account.
                        MyItem.UserProperties("AccountID").Value = Guid.NewGuid.ToString
                        MyItem.UserProperties("Account Manager").Value = WhoAmI
                        MyItem.UserProperties("Team").Value = WhoAmI
                        MyItem.UserProperties("AccountAddress1").Value = Street
                        MyItem.UserProperties("AccountCity").Value = MyCity
                        MyItem.UserProperties("AccountState").Value = MyState
                        MyItem.UserProperties("Accountzip").Value = MyZip
                        MyItem.UserProperties("AccountCountry").Value = MyCountry
                        MyItem.UserProperties("AccountPhone").Value = CustomerRows(1)
                        MyItem.UserProperties("Account Fax").Value = CustomerRows(10)
                        MyItem.UserProperties("NSAccountID").Value = CustomerRows(6)
                        MyItem.UserProperties("Account Status").Value = CustomerRows(3)
                        MyItem.UserProperties("Account Web").Value = CustomerRows(9)
                        ' Alignment is read by column name, not by position like the other fields.
                        MyItem.UserProperties("Alignment").Value = CustomerRows("Subsidiary")

                        MyItem.Save()
                    End If

                Else

                    ' In the unfiltered branch, Account Manager and Team both come from column 4
                    ' of the row instead of from WhoAmI.
                    MyItem = Hostfolder.Items.Add("IPM.Post.SalesOutlook_2000")
                    MyItem.UserProperties("Account Name").Value = CustomerRows(0)
                    MyItem.Subject = CustomerRows(0)
                    MyItem.UserProperties("AccountID").Value = Guid.NewGuid.ToString
                    MyItem.UserProperties("Account Manager").Value = CustomerRows(4)
                    MyItem.UserProperties("Team").Value = CustomerRows(4)
                    MyItem.UserProperties("AccountCountry").Value = MyCountry
                    MyItem.UserProperties("AccountAddress1").Value = Street
                    MyItem.UserProperties("AccountCity").Value = MyCity
                    MyItem.UserProperties("AccountState").Value = MyState
                    MyItem.UserProperties("Accountzip").Value = MyZip
                    MyItem.UserProperties("AccountPhone").Value = CustomerRows(1)
                    MyItem.UserProperties("Account Fax").Value = CustomerRows(0)
                    MyItem.UserProperties("NSAccountID").Value = CustomerRows(6)
                    MyItem.UserProperties("Account Status").Value = CustomerRows(3)
                    MyItem.UserProperties("Account Web").Value = CustomerRows(9)
                    MyItem.UserProperties("Account Fax").Value = CustomerRows(10)
                    MyItem.UserProperties("Alignment").Value = CustomerRows("Subsidiary")

                    MyItem.Save()
                End If

                MetroLabel1.Text = "Skipping " & CustomerRows(0)
                Refresh()
            End If

        Next
        MetroLabel1.Text = "Account Import Finished"
        Refresh()
    End Sub

    ''' <summary>
    ''' Creates contact items in the "Account Contacts" subfolder for search rows whose NetSuiteID
    ''' is not yet stored as NSContactID. Each new contact is attached to an existing account post
    ''' with the same NSAccountID.
    ''' </summary>
    Public Sub GetContacts()
        On Error Resume Next
        checkoutlook(Err.Description)
        MetroLabel1.Text = "Searching NetSuite for Contacts - Please Wait..."
        Refresh()

        Dim MyItems2 As Items

        Dim MyExp As String = ""

        If MyItems.Checked = True Then
            MyItems2 = Hostfolder.Items.Restrict("[Account Manager]='" & Replace(WhoAmI, "'", "''") & "'")
        Else
            MyItems2 = Hostfolder.Items
        End If

        Dim MyArray(MyItems2.Count) As String

        ReDim MyArray(MyItems2.Count - 1)

        Dim MyContactSearchResults As System.Data.DataTable

        Dim iLen As Short

        iLen = 0

        ' Nothing from the search ends the method before any contact is touched.
        MyContactSearchResults = NSTrasactions.SearchContactsWithAdvSearch()
        If TypeName(MyContactSearchResults) = "Nothing" Then Exit Sub

        Dim MyRows() As System.Data.DataRow
        If MyItems.Checked = True Then
            MyRows = MyContactSearchResults.Select(MyExp)
        Else
            MyRows = MyContactSearchResults.Select()
        End If

        Dim drow As System.Data.DataRow
        ' The loop walks every row of the result table directly.
        For Each drow In MyContactSearchResults.Rows
            checkoutlook(Err.Description)
            MetroLabel1.Text = "Checking " & drow("FirstName") & drow("LastName")
            Refresh()

            MyItem = Nothing

            Dim SKey As String
            SKey = Guid.NewGuid.ToString

            myContact = Nothing
            ' The duplicate check runs against the contacts subfolder only, keyed by the row's
            ' NetSuiteID.
            myContact = Hostfolder.Folders("Account Contacts").Items.Find("[NSContactID] ='" & drow("NetSuiteID") & "'")

            If TypeName(myContact) = "Nothing" Then
                Dim MyAcct As Outlook.PostItem = Nothing
                ' When MyItems is checked, the parent account must also have WhoAmI as its Account
                ' Manager. Rows with no matching account post are skipped, so a contact is created
                ' only after its account exists.
                If MyItems.Checked = True Then
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "' And [Account Manager] = '" & Replace(WhoAmI, "'", "''") & "'")
                Else
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "'")
                End If

                If TypeName(MyAcct) <> "Nothing" Then
                    ' Uses the same segment layout as the account address parsing: the street
                    ' comes from segments 1 (and 2 when there are five segments), the city line is
                    ' split on spaces, and other segment counts leave the address blank.
                    Dim Data() As String = Split(drow("Address"), "<br>")
                    Dim Addr() As String

                    Dim Street2 As String = ""
                    Dim MyCity2 As String = ""
                    Dim MyState2 As String = ""
                    Dim MyZip2 As String = ""
                    Dim MyCountry2 As String = ""

                    Select Case UBound(Data)
                        Case 2
                            Addr = Split(Data(2), " ")
                            Street2 = Data(1)
                            If UBound(Addr) >= 2 Then
                                MyCity2 = Addr(0)
                                MyState2 = Addr(1)
                                MyZip2 = Addr(2)
                            End If
                        Case 3
                            Addr = Split(Data(2), " ")
                            Street2 = Data(1)
                            If UBound(Addr) >= 2 Then
                                MyCity2 = Addr(0)
                                MyState2 = Addr(1)
                                MyZip2 = Addr(2)
                            End If
                        Case 4
                            Addr = Split(Data(3), " ")
                            Street2 = Data(1) & " " & Data(2)
                            If UBound(Addr) >= 2 Then
                                MyCity2 = Addr(0)
                                MyState2 = Addr(1)
                                MyZip2 = Addr(2)
                            End If
                            MyCountry2 = Data(4)
                        Case Else

                    End Select

                    MetroLabel1.Text = "Creating " & drow("LastName")
                    Refresh()

                    myContact = Hostfolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")
                    ' The company name, manager, team, alignment and NSAccountID are copied from
                    ' the account post, so they follow the local account rather than the contact
                    ' row.
                    myContact.UserProperties("Account Name").Value = MyAcct.UserProperties("Account Name").Value
                    myContact.CompanyName = MyAcct.UserProperties("Account Name").Value
                    myContact.FirstName = drow("Firstname")
                    myContact.LastName = drow("LastName")
                    ' A fresh local ContactID is generated. GetEmail later copies it into email
                    ' notes.
                    myContact.UserProperties("ContactID").Value = Guid.NewGuid.ToString
                    myContact.UserProperties("AccountID").Value = MyAcct.UserProperties("AccountID").Value
                    myContact.UserProperties("Account Manager").Value = MyAcct.UserProperties("Account Manager").Value
                    myContact.UserProperties("Team").Value = MyAcct.UserProperties("Team").Value
                    myContact.UserProperties("Alignment").Value = MyAcct.UserProperties("Alignment").Value
                    myContact.BusinessAddressStreet = Street2
                    myContact.BusinessAddressCity = MyCity2
                    myContact.BusinessAddressState = MyState2
                    myContact.BusinessAddressPostalCode = MyZip2
                    myContact.BusinessAddressCountry = MyCountry2
                    myContact.BusinessTelephoneNumber = drow("Phone")
                    myContact.MobileTelephoneNumber = drow("MobilePhone")
                    myContact.UserProperties("NSAccountID").Value = MyAcct.UserProperties("NSAccountID").Value
                    ' Storing NetSuiteID lets the next run find this contact and skip the row.
                    myContact.UserProperties("NSContactID").Value = drow("NetSuiteID")
                    myContact.FullName = drow("DisplayName")
                    myContact.Email1Address = drow("Email")
                    myContact.JobTitle = drow("Job Title")


                    myContact.Save()
                    MetroLabel1.Text = "Skipping " & drow(0)
                    Refresh()
                End If
            End If
        Next
        MetroLabel1.Text = "Contact Import Finished"
        Refresh()

    End Sub

    ''' <summary>
    ''' Creates opportunity posts in the "Opportunities" subfolder for rows whose NSOppID is not yet
    ''' stored. Each post is linked to its account post by NSAccountID.
    ''' </summary>
    Public Sub GetOpps()
        On Error Resume Next
        checkoutlook(Err.Description)
        MetroLabel1.Text = "Searching NetSuite for Opportunities - Please Wait..."
        Refresh()

        Dim MyItems2 As Items

        Dim MyExp As String = "AccountManager = '" & Replace(WhoAmI, "'", "''") & "'"
        If MyItems.Checked = True Then
            MyItems2 = Hostfolder.Items.Restrict("[Account Manager]='" & Replace(WhoAmI, "'", "''") & "'")
        Else
            MyItems2 = Hostfolder.Items
        End If

        Dim MyArray(MyItems2.Count) As String

        ReDim MyArray(MyItems2.Count - 1)

        Dim MyOppSearchResults As System.Data.DataTable

        Dim iLen As Short

        iLen = 0

        MyOppSearchResults = NSTrasactions.SearchOppsWithAdvSearch()
        If TypeName(MyOppSearchResults) = "Nothing" Then Exit Sub

        Dim MyRows() As System.Data.DataRow

        ' The result table is not filtered here. When MyItems is checked, ownership is enforced
        ' only through the account lookup below.
        MyRows = MyOppSearchResults.Select()

        Dim drow As System.Data.DataRow
        For Each drow In MyRows
            checkoutlook(Err.Description)
            MetroLabel1.Text = "Checking " & drow("OppName")
            Refresh()

            MyItem = Nothing
            Dim SKey As String
            SKey = Guid.NewGuid.ToString

            ' The duplicate check is keyed by NSOppID within the Opportunities subfolder.
            MyItem = Hostfolder.Folders("Opportunities").Items.Find("[NSOppID] ='" & drow("NSOppID") & "'")

            If TypeName(MyItem) = "Nothing" Then
                Dim MyAcct As Outlook.PostItem = Nothing
                ' The lookup matches on account ID, plus Account Manager when MyItems is checked.
                ' A row whose account is not found creates nothing.
                If MyItems.Checked = True Then
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "' And [Account Manager] = '" & Replace(WhoAmI, "'", "''") & "'")
                Else
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "'")
                End If

                If TypeName(MyAcct) <> "Nothing" Then
                    ' Parses the address segments the same way as the other importers. Street,
                    ' city, state and zip go into the *AddressInfo properties, and the country is
                    ' not written.
                    Dim Data() As String = Split(drow("Address"), "<br>")
                    Dim Addr() As String

                    Dim Street2 As String = ""
                    Dim MyCity2 As String = ""
                    Dim MyState2 As String = ""
                    Dim MyZip2 As String = ""
                    Dim MyCountry2 As String = ""

                    Select Case UBound(Data)
                        Case 2
                            Addr = Split(Data(2), " ")
                            Street2 = Data(1)
                            If UBound(Addr) >= 2 Then
                                MyCity2 = Addr(0)
                                MyState2 = Addr(1)
                                MyZip2 = Addr(2)
                            End If
                        Case 3
                            Addr = Split(Data(2), " ")
                            Street2 = Data(1)
                            If UBound(Addr) >= 2 Then
                                MyCity2 = Addr(0)
                                MyState2 = Addr(1)
                                MyZip2 = Addr(2)
                            End If
                        Case 4
                            Addr = Split(Data(3), " ")
                            Street2 = Data(1) & " " & Data(2)
                            If UBound(Addr) >= 2 Then
                                MyCity2 = Addr(0)
                                MyState2 = Addr(1)
                                MyZip2 = Addr(2)
                            End If
                            MyCountry2 = Data(4)
                        Case Else

                    End Select
                    MetroLabel1.Text = "Creating " & drow("OppName")
                    Refresh()
                    MyItem = Hostfolder.Folders("Opportunities").Items.Add("IPM.Post.Opportunity")
                    MyItem.UserProperties("Account Name").Value = MyAcct.UserProperties("Account Name").Value
                    MyItem.UserProperties("OppID").Value = Guid.NewGuid.ToString
                    MyItem.UserProperties("AccountID").Value = MyAcct.UserProperties("AccountID").Value
                    ' The manager comes from the opportunity row itself, while Team and Alignment
                    ' come from the parent account.
                    MyItem.UserProperties("Account Manager").Value = drow("AccountManager")
                    ' The row's probability is divided by 100, so a value of 75 is stored as 0.75.
                    MyItem.UserProperties("Probability").Value = drow("Probability") / 100
                    MyItem.UserProperties("Expected Close Date").Value = drow("ExpectedClose")
                    MyItem.UserProperties("Actual Close Date").Value = drow("ActualCloseDate")
                    MyItem.UserProperties("Won/Lost").Value = drow("WinLoss")
                    MyItem.UserProperties("Opportunity Name").Value = drow("OppName")
                    MyItem.UserProperties("Lead Source").Value = drow("LeadSource")
                    MyItem.UserProperties("Opportunity Status").Value = drow("Status")
                    MyItem.UserProperties("TotalPurchase").Value = drow("TotalAmount")
                    MyItem.UserProperties("Team").Value = MyAcct.UserProperties("Team").Value
                    MyItem.UserProperties("Alignment").Value = MyAcct.UserProperties("Alignment").Value
                    MyItem.UserProperties("StreetAddressInfo").Value = Street2
                    MyItem.UserProperties("CityAddressInfo").Value = MyCity2
                    MyItem.UserProperties("StateAddressInfo").Value = MyState2
                    MyItem.UserProperties("ZipAddressInfo").Value = MyZip2
                    MyItem.UserProperties("NSAccountID").Value = MyAcct.UserProperties("NSAccountID").Value
                    ' Stored so the next run's Find on NSOppID skips this row.
                    MyItem.UserProperties("NSOppID").Value = drow("NSOppID")

                    MyItem.Save()
                    MetroLabel1.Text = "Skipping " & drow("OppName")
                    Refresh()
                End If
            End If
        Next
        MetroLabel1.Text = "Contact Import Finished"
        Refresh()
    End Sub

    ''' <summary>
    ''' Creates note posts in the "Notes" subfolder for rows whose NSID is not yet stored as
    ''' NSNoteID. Each note is linked to its account post and copies that account's manager, team
    ''' and alignment.
    ''' </summary>
    Public Sub GetNotes()
        On Error Resume Next
        checkoutlook(Err.Description)
        MetroLabel1.Text = "Searching NetSuite for Notes - Please Wait..."
        Refresh()

        Dim MyItems2 As Items

        Dim MyExp As String = "AccountManager = '" & Replace(WhoAmI, "'", "''") & "'"

        If MyItems.Checked = True Then
            MyItems2 = Hostfolder.Items.Restrict("[Account Manager]='" & Replace(WhoAmI, "'", "''") & "'")
        Else
            MyItems2 = Hostfolder.Items
        End If

        Dim MyArray(MyItems2.Count) As String

        ReDim MyArray(MyItems2.Count - 1)

        Dim MyNoteSearchResults As System.Data.DataTable

        Dim iLen As Short

        iLen = 0

        MyNoteSearchResults = NSTrasactions.SearchNotesWithAdvSearch()
        If TypeName(MyNoteSearchResults) = "Nothing" Then Exit Sub

        Dim MyRows() As System.Data.DataRow

        ' When MyItems is checked, only rows whose AccountManager equals WhoAmI are considered.
        ' The account lookup applies the same condition again.
        If MyItems.Checked = True Then
            MyRows = MyNoteSearchResults.Select(MyExp)
        Else
            MyRows = MyNoteSearchResults.Select()
        End If


        Dim drow As System.Data.DataRow
        For Each drow In MyRows

            checkoutlook(Err.Description)
            MetroLabel1.Text = "Checking " & drow("Subject")
            Refresh()

            MyItem = Nothing
            Dim SKey As String
            SKey = Guid.NewGuid.ToString

            ' Notes share this folder and key with GetEmail's items, so an ID already stored by
            ' either importer is skipped by both.
            MyItem = Hostfolder.Folders("Notes").Items.Find("[NSNoteID] ='" & drow("NSID") & "'")

            If TypeName(MyItem) = "Nothing" Then
                Dim MyAcct As Outlook.PostItem = Nothing
                If MyItems.Checked = True Then
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "' And [Account Manager] = '" & Replace(WhoAmI, "'", "''") & "'")
                Else
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "'")
                End If
                If TypeName(MyAcct) <> "Nothing" Then
                    MetroLabel1.Text = "Creating " & drow("Subject")
                    Refresh()
                    MyItem = Hostfolder.Folders("Notes").Items.Add("IPM.Post.Note")
                    MyItem.UserProperties("Account Name").Value = MyAcct.UserProperties("Account Name").Value
                    MyItem.Subject = drow("Subject")
                    ' The row body is assigned as HTML rather than plain text.
                    MyItem.HTMLBody = drow("Body")
                    MyItem.UserProperties("Activity Date").Value = drow("ActivityDate")
                    MyItem.UserProperties("Type").Value = drow("Type")
                    MyItem.UserProperties("NoteID").Value = Guid.NewGuid.ToString
                    MyItem.UserProperties("AccountID").Value = MyAcct.UserProperties("AccountID").Value
                    MyItem.UserProperties("Account Manager").Value = MyAcct.UserProperties("Account Manager").Value
                    MyItem.UserProperties("Team").Value = MyAcct.UserProperties("Team").Value
                    MyItem.UserProperties("Alignment").Value = MyAcct.UserProperties("Alignment").Value
                    MyItem.UserProperties("Original Sender").Value = drow("Author")
                    MyItem.UserProperties("NSAccountID").Value = MyAcct.UserProperties("NSAccountID").Value
                    ' Records the source ID that the duplicate check at the top of the loop
                    ' searches for.
                    MyItem.UserProperties("NSNoteID").Value = drow("NSID")

                    MyItem.Save()
                    MetroLabel1.Text = "Skipping " & drow("Subject")
                    Refresh()
                End If
            End If
        Next
        MetroLabel1.Text = "Notes Import Finished"
        Refresh()
    End Sub

    ''' <summary>
    ''' Creates note posts in the "Notes" subfolder for email rows. Each email is attached to the
    ''' contact whose address matches the row's Email column, rather than to an account.
    ''' </summary>
    Public Sub GetEmail()
        On Error Resume Next
        checkoutlook(Err.Description)
        MetroLabel1.Text = "Searching NetSuite for Email - Please Wait..."
        Refresh()

        Dim MyItems2 As Items

        Dim MyExp As String = "AccountManager = '" & Replace(WhoAmI, "'", "''") & "'"
        If MyItems.Checked = True Then
            MyItems2 = Hostfolder.Items.Restrict("[Account Manager]='" & Replace(WhoAmI, "'", "''") & "'")
        Else
            MyItems2 = Hostfolder.Items
        End If

        Dim MyArray(MyItems2.Count) As String

        ReDim MyArray(MyItems2.Count - 1)

        Dim MyEmailSearchResults As System.Data.DataTable

        Dim iLen As Short

        iLen = 0

        MyEmailSearchResults = NSTrasactions.SearchEmailWithAdvSearch()
        If TypeName(MyEmailSearchResults) = "Nothing" Then Exit Sub

        Dim MyRows() As System.Data.DataRow

        If MyItems.Checked = True Then
            ' When MyItems is checked, rows are filtered by the AccountManager column, as in
            ' GetNotes.
            MyRows = MyEmailSearchResults.Select(MyExp)
        Else
            MyRows = MyEmailSearchResults.Select()
        End If


        Dim drow As System.Data.DataRow
        For Each drow In MyRows

            checkoutlook(Err.Description)
            MetroLabel1.Text = "Checking " & drow("Subject")
            Refresh()

            MyItem = Nothing
            Dim SKey As String
            SKey = Guid.NewGuid.ToString

            ' Checks the same Notes folder and NSNoteID key as GetNotes.
            MyItem = Hostfolder.Folders("Notes").Items.Find("[NSNoteID] ='" & drow("NSID") & "'")

            If TypeName(MyItem) = "Nothing" Then
                ' Rows with an empty Email are skipped, because an empty pattern would reduce to
                ' Like '%%' in the query below.
                If drow("Email") = "" Then Continue For

                ' The "@SQL=" prefix makes Find take a DASL query. Three contact properties,
                ' addressed by MAPI schema names, are each tested with Like '%address%', which is
                ' a substring match. Single quotes in the address are doubled.
                Dim myFind As String = "@SQL=""" & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(drow("Email"), "'", "''") & "%' OR """ & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(drow("Email"), "'", "''") & "%' OR """ & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(drow("Email"), "'", "''") & "%'"

                myContact = Nothing
                ' Find returns the first matching contact, and a row with no matching contact
                ' creates nothing.
                myContact = Hostfolder.Folders("Account Contacts").Items.Find(myFind)

                If TypeName(myContact) <> "Nothing" Then
                    MetroLabel1.Text = "Creating " & drow("Subject")
                    Refresh()
                    MyItem = Hostfolder.Folders("Notes").Items.Add("IPM.Post.Note")
                    MyItem.UserProperties("Account Name").Value = myContact.UserProperties("Account Name").Value
                    ' Picks the subject. A non-empty Type becomes the subject. With an empty Type,
                    ' a Subject of "-system-" is replaced by the empty Type, and any other Subject
                    ' such as "Hello" is kept as it is.
                    If drow("Type") = "" Then
                        If drow("Subject") = "-system-" Then
                            MyItem.Subject = drow("Type")
                        Else
                            MyItem.Subject = drow("Subject")
                        End If
                    Else
                        MyItem.Subject = drow("Type")
                    End If

                    MyItem.HTMLBody = drow("Body")
                    MyItem.UserProperties("Activity Date").Value = drow("ActivityDate")
                    ' The Type property is always "Email", whatever the row's Type column holds.
                    MyItem.UserProperties("Type").Value = "Email"
                    MyItem.UserProperties("NoteID").Value = Guid.NewGuid.ToString
                    ' The account and contact IDs come from the matched contact, so the note links
                    ' to the same local account as that contact.
                    MyItem.UserProperties("AccountID").Value = myContact.UserProperties("AccountID").Value
                    MyItem.UserProperties("ContactID").Value = myContact.UserProperties("ContactID").Value
                    MyItem.UserProperties("Contact Name").Value = myContact.FirstName & " " & myContact.LastName
                    MyItem.UserProperties("Account Manager").Value = myContact.UserProperties("Account Manager").Value
                    MyItem.UserProperties("Team").Value = myContact.UserProperties("Team").Value
                    MyItem.UserProperties("Alignment").Value = myContact.UserProperties("Alignment").Value
                    MyItem.UserProperties("Original Sender").Value = drow("Email")
                    MyItem.UserProperties("NSAccountID").Value = myContact.UserProperties("NSAccountID").Value
                    MyItem.UserProperties("NSContactID").Value = myContact.UserProperties("NSContactID").Value
                    ' Stored so the next run's Find on NSNoteID skips this row.
                    MyItem.UserProperties("NSNoteID").Value = drow("NSID")

                    MyItem.Save()
                    MetroLabel1.Text = "Skipping " & drow("Subject")
                    Refresh()
                End If
            End If
        Next
        MetroLabel1.Text = "Notes Import Finished"
        Refresh()
    End Sub

    ''' <summary>
    ''' Creates transaction posts in the "NS Transactions" subfolder for rows whose NSTXID is not
    ''' yet stored. Each post is linked to its account post by NSAccountID.
    ''' </summary>
    Public Sub GetTransactions()
        On Error Resume Next
        checkoutlook(Err.Description)
        MetroLabel1.Text = "Searching NetSuite for Transactions - Please Wait..."
        Refresh()

        Dim MyItems2 As Items

        Dim MyExp As String = "AccountManager = '" & Replace(WhoAmI, "'", "''") & "'"

        If MyItems.Checked = True Then
            MyItems2 = Hostfolder.Items.Restrict("[Account Manager]='" & Replace(WhoAmI, "'", "''") & "'")
        Else
            MyItems2 = Hostfolder.Items
        End If

        Dim MyArray(MyItems2.Count) As String

        ReDim MyArray(MyItems2.Count - 1)

        Dim MyTxnSearchResults As System.Data.DataTable

        Dim iLen As Short

        iLen = 0

        MyTxnSearchResults = NSTrasactions.SearchTransactionsWithAdvSearch()
        If TypeName(MyTxnSearchResults) = "Nothing" Then Exit Sub

        Dim MyRows() As System.Data.DataRow

        ' Every row is considered. When MyItems is checked, only the account lookup below
        ' restricts which rows create items.
        MyRows = MyTxnSearchResults.Select()

        Dim drow As System.Data.DataRow
        For Each drow In MyRows
            checkoutlook(Err.Description)
            MetroLabel1.Text = "Checking " & drow("OppName")
            Refresh()

            MyItem = Nothing

            Dim SKey As String
            SKey = Guid.NewGuid.ToString

            ' The duplicate check is keyed by NSTXID. The lookup uses the folder name "NS
            ' TransActions", while items are added to "NS Transactions".
            MyItem = Hostfolder.Folders("NS TransActions").Items.Find("[NSTXID] ='" & drow("NSTXID") & "'")

            If TypeName(MyItem) = "Nothing" Then
                Dim MyAcct As Outlook.PostItem = Nothing
                ' The lookup matches on account ID, plus Account Manager when MyItems is checked.
                ' A row without a matching account post is skipped.
                If MyItems.Checked = True Then
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "' And [Account Manager] = '" & Replace(WhoAmI, "'", "''") & "'")
                Else
                    MyAcct = Hostfolder.Items.Find("[NSAccountID] ='" & drow("NSAccountID") & "'")
                End If
                If TypeName(MyAcct) <> "Nothing" Then
                    Dim Data() As String = Split(drow("Address"), "<br>")
                    Dim Addr() As String

                    Dim Street As String = ""
                    Dim MyCity As String = ""
                    Dim MyState As String = ""
                    Dim MyZip As String = ""
                    Dim MyCountry As String = ""

                    Select Case UBound(Data)
                        Case 2
                            Addr = Split(Data(2), " ")
                            Street = Data(1)
                            If UBound(Addr) >= 2 Then
                                MyCity = Addr(0)
                                MyState = Addr(1)
                                MyZip = Addr(2)
                            End If
                        Case 3
                            Addr = Split(Data(2), " ")
                            Street = Data(1)
                            If UBound(Addr) >= 2 Then
                                MyCity = Addr(0)
                                MyState = Addr(1)
                                MyZip = Addr(2)
                            End If
                        Case 4
                            Addr = Split(Data(3), " ")
                            Street = Data(1) & " " & Data(2)
                            If UBound(Addr) >= 2 Then
                                MyCity = Addr(0)
                                MyState = Addr(1)
                                MyZip = Addr(2)
                            End If
                            MyCountry = Data(4)
                        Case Else

                    End Select
                    MetroLabel1.Text = "Creating " & drow("Type")
                    Refresh()
                    ' Each transaction gets its own local TXID GUID alongside the source NSTXID.
                    MyItem = Hostfolder.Folders("NS Transactions").Items.Add("IPM.Post.NSTransaction")
                    MyItem.UserProperties("Account Name").Value = MyAcct.UserProperties("Account Name").Value
                    MyItem.UserProperties("TXID").Value = Guid.NewGuid.ToString
                    MyItem.UserProperties("AccountID").Value = MyAcct.UserProperties("AccountID").Value
                    ' The manager comes from the row. Team, Alignment and NSAccountID come from
                    ' the parent account post.
                    MyItem.UserProperties("Account Manager").Value = drow("AccountManager")
                    MyItem.UserProperties("NSTXID").Value = drow("NSTXID")
                    MyItem.UserProperties("TSDate").Value = drow("TSDate")
                    ' The row's Type column is stored as the NSTransaction property, and the same
                    ' value is shown in the "Creating" label.
                    MyItem.UserProperties("NSTransaction").Value = drow("Type")
                    MyItem.UserProperties("TSAmount").Value = drow("TSAmount")
                    MyItem.UserProperties("Team").Value = MyAcct.UserProperties("Team").Value
                    MyItem.UserProperties("Alignment").Value = MyAcct.UserProperties("Alignment").Value
                    MyItem.UserProperties("NSAccountID").Value = MyAcct.UserProperties("NSAccountID").Value
                    MyItem.UserProperties("TSStatus").Value = drow("TSStatus")
                    MyItem.Save()
                    MetroLabel1.Text = "Skipping " & drow("OppName")
                    Refresh()
                End If

            End If
        Next
        MetroLabel1.Text = "Contact Import Finished"
        Refresh()

    End Sub

    Public Sub checkoutlook(Optional ByVal MyError As String = "")

    End Sub

    Private Sub Import_ContextMenuStripChanged(sender As System.Object, e As System.EventArgs) Handles Import.ContextMenuStripChanged

    End Sub
End Class
