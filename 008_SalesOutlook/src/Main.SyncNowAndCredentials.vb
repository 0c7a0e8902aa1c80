' Syncs records from the NS service into folders under Hostfolder and stores the user's NS login
' settings. GetEmail and GetTransactions each fetch a DataTable from NSClient. They skip rows
' already in Outlook by their NS id, and build new post items that copy linking fields from a
' matching contact or account item. SynNow_Click runs the full sync as a fixed sequence of steps
' under the shared Syncing flag, shows progress in a PleaseWait form and passes Err.Description to
' CheckOutlook after most steps. MetroButton1_Click writes credentials and the employee's
' subsidiary to the current user's registry, while Activated and Deactivate show and hide the
' form.
Imports MetroFramework.Forms
Imports System
Imports System.Environment
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Threading
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Main
    Inherits MetroFramework.Forms.MetroForm


    ''' <summary>
    ''' Creates a note in the Notes subfolder for each NS email row that has no note yet, and
    ''' attaches it to the first Account Contacts entry whose email fields contain the row's
    ''' address. A row is passed over through nextrow if its NSNoteID already exists, its Email is
    ''' empty or no contact matches.
    ''' </summary>
    Public Sub GetEmail()
        ' With Resume Next, a failed Outlook call does not stop the loop and execution goes on at
        ' the next statement.
        On Error Resume Next
        'this is for connecting NS transactions to Outlook
        'we first connect all of the NS transactions to their appropriate Outlook items
        'then if there is not already a corresponding item then we add it
        'we use the LineID to search for existing TXID matches
        'we call in transactions once to find the most recent line ID

        Me.Refresh()


        Dim OLTrans As Outlook.Items
        Dim MyFilter As String = "AccountManager = '" & WhoAmI & "'"
        OLTrans = Hostfolder.Items.Restrict("[Account Manager]='" & WhoAmI & "'")
        ' marr is first sized OLTrans.Count + 1 slots and then ReDim'd to exactly OLTrans.Count;
        ' with zero matching items the upper bound becomes -1, an empty array.
        Dim marr(OLTrans.Count) As String
        ReDim marr(OLTrans.Count - 1)

        Dim iTotal As Short = 0

        Dim NSEvents As DataTable
        Dim foundrows As DataRow() 'AccountManager
        Dim thisNSID As String
        Dim EMailGUID As String

        NSEvents = NSClient.NSTrasactions.SearchEmailWithAdvSearch()

        ' TypeName gives "Nothing" for a null reference, so an empty search result ends the method
        ' before any Outlook item is touched.
        If TypeName(NSEvents) = "Nothing" Then
            Exit Sub
        End If

        Dim MyRow As DataRow
        ' foundrows uses DataTable filter syntax on the AccountManager column, but the loop below
        ' walks NSEvents.Rows, so foundrows does not restrict which emails are imported here.
        foundrows = NSEvents.Select(MyFilter)
        ' filter the rows for a purticular person

        For Each MyRow In NSEvents.Rows
            Me.Refresh()
            ' Clearing MyItem first means that if the Find below raises, MyItem stays Nothing and
            ' the row is treated as not yet imported.
            MyItem = Nothing 'reset myitem to nothing
            EMailGUID = System.Guid.NewGuid.ToString() ' create a new GUID for TXID
            ' The lookup by NSNoteID keeps reruns from duplicating notes: a row whose NSID is
            ' already on a note is left alone.
            MyItem = Hostfolder.Folders("Notes").Items.Find("[NSNoteID] ='" & MyRow("NSID") & "'")
            If TypeName(MyItem) = "Nothing" Then
                If MyRow("Email") = "" Then
                    GoTo nextrow
                End If
                'here we need to find the Contact based on the Email Address
                Dim myFilter2 As String = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"  ' Business
                myFilter2 = myFilter2 & Chr(34) & " Like '%" & MyRow("Email") & "%'" & " OR "  ' Business
                myFilter2 = myFilter2 & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"  ' Home
                myFilter2 = myFilter2 & Chr(34) & " Like '%" & MyRow("Email") & "%' OR "  ' Home
                myFilter2 = myFilter2 & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"  ' Other
                myFilter2 = myFilter2 & Chr(34) & " Like '%" & MyRow("Email") & "%'"  ' Other
                myContact = Nothing
                myContact = Hostfolder.Folders("Account Contacts").Items.Find(myFilter2)
                If TypeName(myContact) = "Nothing" Then 'the contact doesnt exist
                    GoTo nextrow
                End If
                Me.Refresh()
                ' The new note takes account, team, alignment, manager and the NS account and
                ' contact ids from the matched contact, so it is linked the same way that contact
                ' is.
                MyItem = Hostfolder.Folders("Notes").Items.Add("IPM.Post.Note")
                MyItem.UserProperties("Account Name").Value = myContact.UserProperties("Account Name").Value
                ' A non-empty Type becomes the subject; with an empty Type the row Subject is
                ' used, except that the placeholder "-system-" is replaced by Type, which is empty
                ' here, giving a blank subject.
                If MyRow("Type") = "" Then
                    If MyRow("Subject") = "-system-" Then
                        MyItem.Subject = MyRow("Type")
                    Else
                        MyItem.Subject = MyRow("Subject")
                    End If

                Else
                    MyItem.Subject = MyRow("Type")
                End If

                MyItem.HTMLBody = MyRow("Body")
                MyItem.UserProperties("Activity Date").Value = MyRow("ActivityDate")
                MyItem.UserProperties("Type").Value = "Email"
                ' NoteID is a fresh GUID per created note, separate from NSNoteID, which holds the
                ' NS id used by the duplicate check above.
                MyItem.UserProperties("NoteID").Value = Guid.NewGuid.ToString
                MyItem.UserProperties("AccountID").Value = myContact.UserProperties("AccountID").Value
                MyItem.UserProperties("ContactID").Value = myContact.UserProperties("ContactID").Value
                MyItem.UserProperties("Contact Name").Value = myContact.FirstName & " " & myContact.LastName
                MyItem.UserProperties("Account Manager").Value = myContact.UserProperties("Account Manager").Value
                MyItem.UserProperties("Team").Value = myContact.UserProperties("Team").Value
                MyItem.UserProperties("Alignment").Value = myContact.UserProperties("Alignment").Value
                MyItem.UserProperties("Original Sender").Value = MyRow("Email")
                MyItem.UserProperties("NSAccountID").Value = myContact.UserProperties("NSAccountID").Value
                MyItem.UserProperties("NSContactID").Value = myContact.UserProperties("NSContactID").Value
                MyItem.UserProperties("NSNoteID").Value = MyRow("NSID")

                ' Save commits the note to the folder, which is what lets the NSNoteID Find on a
                ' later run see it and skip the row.
                MyItem.Save()
                Me.Refresh()
            End If
nextrow:
        Next
        Me.Refresh()

    End Sub


    ''' <summary>
    ''' Follows the same pattern as GetEmail for NS transactions: rows for WhoAmI that have no
    ''' NSTXID match in the transactions folder become new items in NS Transactions. Each new item
    ''' copies account fields from the host-folder item with the same NSAccountID and account
    ''' manager.
    ''' </summary>
    Public Sub GetTransactions()
        On Error Resume Next
        'this is for connecting NS transactions to Outlook
        'we first connect all of the NS transactions to their appropriate Outlook items
        'then if there is not already a corresponding item then we add it
        'we use the LineID to search for existing TXID matches
        'we call in transactions once to find the most recent line ID

        Me.Refresh()


        Dim OLTrans As Outlook.Items
        Dim MyFilter As String = "AccountManager = '" & WhoAmI & "'"
        OLTrans = Hostfolder.Items.Restrict("[Account Manager]='" & WhoAmI & "'")
        Dim marr(OLTrans.Count) As String
        ReDim marr(OLTrans.Count - 1)

        Dim iTotal As Short = 0

        Dim NSEvents As DataTable
        Dim foundrows As DataRow() 'AccountManager
        Dim thisNSID As String
        Dim EMailGUID As String

        NSEvents = NSClient.NSTrasactions.SearchTransactionsWithAdvSearch()


        If TypeName(NSEvents) = "Nothing" Then
            Exit Sub
        End If

        Dim MyRow As DataRow

        ' Here the loop walks foundrows, so only rows whose AccountManager equals WhoAmI are
        ' processed.
        foundrows = NSEvents.Select(MyFilter)
        ' filter the rows for a purticular person

        For Each MyRow In foundrows
            Me.Refresh()
            MyItem = Nothing 'reset myitem to nothing
            EMailGUID = System.Guid.NewGuid.ToString() ' create a new GUID for TXID
            MyItem = Hostfolder.Folders("NS TransActions").Items.Find("[NSTXID] ='" & MyRow("NSTXID") & "'")
            If TypeName(MyItem) = "Nothing" Then
                Dim myitem2 As Outlook.PostItem = Nothing
                ' The parent account is found by NSAccountID plus WhoAmI; a transaction whose
                ' account is not in the host folder for this user is skipped.
                myitem2 = Hostfolder.Items.Find("[NSAccountID] ='" & MyRow("NSAccountID") & "' And [Account Manager] = '" & WhoAmI & "'")
                If TypeName(myitem2) = "Nothing" Then
                    GoTo nextrow
                End If


                ' Splits the address on "<br>". For "X<br>1 Main St<br>Town ST 12345", UBound is
                ' 2, Line1 becomes "1 Main St" and the last part splits on spaces into Line2
                ' "Town", Line3 "ST" and Line4 "12345".
                Dim strArray() As String = Split(MyRow("Address"), "<br>")
                Dim addarray() As String
                Dim Line1 As String = ""
                Dim Line2 As String = ""
                Dim Line3 As String = ""
                Dim Line4 As String = ""
                Dim Line5 As String = ""
                ' Only UBound 2, 3 or 4 is handled and element 0 is never read; any other count
                ' leaves all five lines empty, and Line2 to Line4 stay empty unless the split part
                ' has at least three words.
                Select Case UBound(strArray)
                    Case = 2
                        addarray = Split(strArray(2), " ")
                        Line1 = strArray(1)
                        If UBound(addarray) >= 2 Then Line2 = addarray(0)
                        If UBound(addarray) >= 2 Then Line3 = addarray(1)
                        If UBound(addarray) >= 2 Then Line4 = addarray(2)

                    ' With four parts the layout matches the three-part case and index 3 is not
                    ' read.
                    Case = 3
                        addarray = Split(strArray(2), " ")
                        Line1 = strArray(1)
                        If UBound(addarray) >= 2 Then Line2 = addarray(0)
                        If UBound(addarray) >= 2 Then Line3 = addarray(1)
                        If UBound(addarray) >= 2 Then Line4 = addarray(2)

                    ' With five parts, indexes 1 and 2 are joined by a space as Line1, index 3 is
                    ' split into words, and index 4 goes to Line5.
                    Case = 4
                        addarray = Split(strArray(3), " ")
                        Line1 = strArray(1) & " " & strArray(2)
                        If UBound(addarray) >= 2 Then Line2 = addarray(0)
                        If UBound(addarray) >= 2 Then Line3 = addarray(1)
                        If UBound(addarray) >= 2 Then Line4 = addarray(2)
                        Line5 = strArray(4)


                End Select
                Me.Refresh()


                MyItem = Hostfolder.Folders("NS Transactions").Items.Add("IPM.Post.NSTransaction")
                MyItem.UserProperties("Account Name").Value = myitem2.UserProperties("Account Name").Value
                ' TXID is a new GUID per item, while NSTXID keeps the NS id that the Find above
                ' matches on.
                MyItem.UserProperties("TXID").Value = System.Guid.NewGuid.ToString
                MyItem.UserProperties("AccountID").Value = myitem2.UserProperties("AccountID").Value
                MyItem.UserProperties("Account Manager").Value = MyRow("AccountManager")
                MyItem.UserProperties("NSTXID").Value = MyRow("NSTXID")
                MyItem.UserProperties("TSDate").Value = MyRow("TSDate")
                MyItem.UserProperties("NSTransaction").Value = MyRow("Type")
                MyItem.UserProperties("TSAmount").Value = MyRow("TSAmount")
                MyItem.UserProperties("Team").Value = myitem2.UserProperties("Team").Value
                MyItem.UserProperties("Alignment").Value = myitem2.UserProperties("Alignment").Value
                MyItem.UserProperties("NSAccountID").Value = myitem2.UserProperties("NSAccountID").Value
                MyItem.UserProperties("TSStatus").Value = MyRow("TSStatus")
                MyItem.Save()
                Me.Refresh()

            End If
nextrow:
        Next
        Me.Refresh()

    End Sub

    Private Sub NSPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NSPassword.Click

    End Sub

    Private Sub MetroLabel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MetroLabel3.Click

    End Sub

    Private Sub MetroLabel4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MainOffice.Click

    End Sub

    Private Sub MetroLabel4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MetroLabel4.Click

    End Sub

    ''' <summary>
    ''' Saves the login fields under the current user's SalesOutlook key, then looks up the employee
    ''' record for the entered login to store its subsidiary id, subsidiary name and employee id.
    ''' The password is written only in the form returned by NSEntity.Encrypt.
    ''' </summary>
    Private Sub MetroButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MetroButton1.Click
        On Error Resume Next


        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuiteCompanyID", NSCompany.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuiteUserName", NSLogin.Text)
        Dim EncryptedPassword = NSClient.NSEntity.Encrypt(NSPassword.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuitePassword", EncryptedPassword)

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuite Subsidiary", MainOffice.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NSAPPID", ApplicationID.Text)
        Dim oldSubsidiary = Convert.ToString(Masterkey.GetValue("NetSuite SubsidiaryID", ""))
        ' If this lookup fails, Resume Next leaves EmpX Nothing, every following line that reads
        ' EmpX is skipped, and the subsidiary typed into MainOffice stays as saved above; on
        ' success it is overwritten with the looked-up name.
        Dim EmpX As NSClient.com.netsuite.webservices.Employee = NSClient.NSEntity.GetSubsidiaryforUser(NSLogin.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuite SubsidiaryID", EmpX.subsidiary.internalId)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuite Subsidiary", EmpX.subsidiary.name)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuiteEmployeeID", EmpX.internalId)

        ' The subsidiary name is also stored as Alignment under the Outlook options key.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook", "Alignment", EmpX.subsidiary.name)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\SalesOutlook\\NetSuite", "NetSuiteRole", RoleID.Text)

        ' The check runs after all writes, so an empty MainOffice still saves everything but
        ' leaves the form on screen instead of minimizing it.
        If MainOffice.Text = "" Then
            Exit Sub
        End If

        Me.WindowState = FormWindowState.Minimized

    End Sub

    Private Sub RoleID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RoleID.Click

    End Sub

    Private Sub ApplicationID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplicationID.Click

    End Sub

    Private Sub MetroLabel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MetroLabel2.Click

    End Sub

    Private Sub MetroPanel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MetroPanel1.Paint

    End Sub

    ''' <summary>
    ''' Activation restores and shows the form and Deactivate hides it, so the window disappears
    ''' whenever focus leaves it. Both pass the numeric window state and the last error text to
    ''' CheckOutlook.
    ''' </summary>
    Private Sub Main_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
        CheckOutlook("  " & Me.WindowState & " Activated " & Err.Description)

        Me.WindowState = FormWindowState.Normal
        Me.Show()

    End Sub

    Private Sub Main_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        On Error Resume Next
        CheckOutlook("  " & Me.WindowState & " Deactivated " & Err.Description)


        Me.Hide()

    End Sub

    ''' <summary>
    ''' Syncing blocks re-entry: a click during a running sync returns at once. New records are
    ''' pulled in first (accounts, contacts, opportunities, notes, tasks, appointments,
    ''' transactions), then changed Outlook records are searched.
    ''' </summary>
    Private Sub SynNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SynNow.Click
        On Error Resume Next
        If Syncing Then Exit Sub
        Syncing = True

        Dim Please As New PleaseWait

        Please.Text = "Starting Sync Process"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        ' CheckOutlook gets the current Err.Description after each step, except after
        ' CheckNSTransactions and SearchAppts.
        CheckOutlook(Err.Description)

        Please.Text = "Checking for new Accounts"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckAccounts()
        CheckOutlook(Err.Description)


        Please.Text = "Checking for new Contacts"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckContacts()
        CheckOutlook(Err.Description)


        Please.Text = "Checking for new Opportunities"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckOpportunities()
        CheckOutlook(Err.Description)


        Please.Text = "Checking for new Notes"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckContactNotes()
        CheckOutlook(Err.Description)

        CheckNotes()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for new Tasks"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckTasks()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for new Appointments"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckAppts()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for new Transactions"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        CheckNSTransactions()

        Please.Text = "Checking for changed Accounts"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        SearchOutlookAccounts()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for changed Contacts"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        SearchOutlookContacts()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for changed Transactions"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        SearchOutlookTransactions()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for changed Tasks"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        SearchTasks()
        CheckOutlook(Err.Description)

        Please.Text = "Checking for changed Appointments"
        Please.Refresh()
        Please.Show()
        Please.Refresh()
        SearchAppts()

        Please.Hide()
        Please.Close()
        Please = Nothing
        ' Because errors resume at the next statement, a failing step still lets the method reach
        ' this reset, so Syncing is not left True.
        Syncing = False

    End Sub

    Private Sub Main_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus

    End Sub

    Private Sub Main_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

    End Sub

    ''' <summary>
    ''' End terminates the whole process right after the form closes, not just this window.
    ''' </summary>
    Private Sub MetroButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MetroButton2.Click
        Me.Hide()
        Me.Close()
        End

    End Sub


End Class
