' Keeps Outlook items and NetSuite records in step from the main form. A timer tick runs a fixed
' chain of upload passes, guarded by the shared Syncing flag so a tick that arrives mid-run
' returns at once. Each upload pass restricts an Outlook folder to items that lack a NetSuite ID,
' sends them through NSEntity, and writes the returned ID back as a user property, which drops the
' item out of that pass's filter next time. SearchExistingAccount and MySettings fill ItemGrid
' from NetSuite searches, and a double-click on the grid copies a hidden ID column into Outlook or
' into form fields, depending on ItemType's text.
Imports SalesOutlook
Imports Microsoft.Office.Interop
Imports NSClient
Imports Microsoft.Win32

Partial Public Class Main
    Inherits MetroFramework.Forms.MetroForm

    ''' <summary>
    ''' Rebuilds ItemGrid as a customer picker: clears it, restyles it, then binds the DataTable
    ''' built from a customer search by name. Columns are addressed by position, so the layout
    ''' depends on the table's column order, and ItemGrid_DoubleClick reads hidden column 6 in the
    ''' Account case. Under On Error Resume Next a failing line is skipped, so a table with fewer
    ''' columns leaves the grid partly labelled instead of raising.
    ''' </summary>
    Private Sub SearchExistingAccount(ByVal AccountName As String)
        On Error Resume Next
        ItemGrid.Rows.Clear()
        ItemGrid.Columns.Clear()
        ItemGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ItemGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue
        ItemGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White
        ItemGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ItemGrid.ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.LightSteelBlue
        Dim mysearch As com.netsuite.webservices.SearchResult = NSEntity.GetCustomerByName(AccountName)
        ' TypeName returns "Nothing" for a null reference, so an empty search result leaves the
        ' grid cleared and unbound.
        If TypeName(mysearch) = "Nothing" Then
            Return
        End If
        Dim DT As DataTable = NSTrasactions.processCustomerSearchResponse(mysearch, False)
        ItemGrid.DataSource = DT
        ItemGrid.Columns(0).HeaderText = "Company"
        ItemGrid.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(0).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(0).Name = "Company"
        ItemGrid.Columns(1).HeaderText = "Phone"
        ItemGrid.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(1).Name = "Phone"
        ItemGrid.Columns(2).HeaderText = "Address"
        ItemGrid.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(2).Name = "Address"

        ItemGrid.Columns(5).HeaderText = "Status"
        ItemGrid.Columns(5).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(5).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(5).Name = "Status"

        ItemGrid.Columns(5).HeaderText = "Account Manager"
        ItemGrid.Columns(5).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(5).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(5).Name = "Account Manager"

        ItemGrid.Columns(5).HeaderText = "Created"
        ItemGrid.Columns(5).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(5).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(5).Name = "Created"

        ItemGrid.Columns(6).HeaderText = "EntryID"
        ItemGrid.Columns(6).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(6).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(6).Visible = False

        ItemGrid.BringToFront()

    End Sub
    ''' <summary>
    ''' Acts on the first selected row and picks its target from ItemType.Text. In the Account case,
    ''' the Outlook post whose AccountID matches the AccountID box gets column 6 stored as
    ''' NSAccountID and is saved, which takes it out of CheckAccounts' upload filter. In the
    ''' Subsidiary case, column 0 and hidden column 2 from the MySettings layout fill MainOffice and
    ''' NSID. With no row selected, the indexing lines fail and are skipped silently.
    ''' </summary>
    Private Sub ItemGrid_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ItemGrid.DoubleClick
        On Error Resume Next
        Select Case ItemType.Text
            Case "Account"
                MyItem = CType(Hostfolder.Items.Find("[AccountID] = '" + AccountID.Text + "'"), Outlook.PostItem)
                MyItem.UserProperties("NSAccountID").Value = ItemGrid.SelectedRows(0).Cells(6).Value
                MyItem.Save()

            Case "Subsidiary"
                MainOffice.Text = ItemGrid.SelectedRows(0).Cells(0).Value
                NSID.Text = ItemGrid.SelectedRows(0).Cells(2).Value
        End Select

    End Sub
    ''' <summary>
    ''' Switches ItemGrid to the subsidiary picker. ItemType is set first so a later double-click
    ''' takes the Subsidiary branch, then the grid is filled from GetSubsidiaryByName called with an
    ''' empty name.
    ''' </summary>
    Private Sub MySettings()
        On Error Resume Next
        CheckOutlook(Err.Description)
        ItemType.Text = "Subsidiary"
        ItemGrid.Rows.Clear()
        ItemGrid.Columns.Clear()
        ItemGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ItemGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue
        ItemGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White
        ItemGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black
        ItemGrid.ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.LightSteelBlue

        Dim mysearch As com.netsuite.webservices.SearchResult = NSEntity.GetSubsidiaryByName("")
        If TypeName(mysearch) = "Nothing" Then
            Return
        End If
        Dim DT As DataTable = NSTrasactions.processSubsidiarySearchResponse(mysearch)

        ItemGrid.DataSource = DT
        ItemGrid.Columns(0).HeaderText = "Subsidiary"
        ItemGrid.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(0).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(0).Name = "Subsidiary"


        ItemGrid.Columns(1).HeaderText = "Address"
        ItemGrid.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(1).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(1).Name = "Address"

        ' Column 2 carries the ID that ItemGrid_DoubleClick copies into NSID; hiding it keeps it
        ' readable from the row's cells.
        ItemGrid.Columns(2).HeaderText = "EntryID"
        ItemGrid.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ItemGrid.Columns(2).DefaultCellStyle.WrapMode = DataGridViewTriState.[False]
        ItemGrid.Columns(2).Visible = False

        ItemGrid.BringToFront()
    End Sub
    ''' <summary>
    ''' Called after most steps with Err.Description or a progress label; the body only builds a
    ''' folder path from the APPDATA environment variable into a local.
    ''' </summary>
    Public Sub CheckOutlook(Optional ByVal myerror As String = "")
        On Error Resume Next

        Dim Hospath As String
        Hospath = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\"

    End Sub
    ''' <summary>
    ''' A double-click on the tray icon shows the form again even if it is hidden; the single-click
    ''' handler below only activates and restores it, without calling Show.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SalesOutlookNetSuiteTaskBar.MouseDoubleClick
        Me.Activate()
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub
    Private Sub JalviLinNetSuite_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SalesOutlookNetSuiteTaskBar.MouseClick
        Me.Activate()
        Me.WindowState = FormWindowState.Normal
    End Sub
    ''' <summary>
    ''' Releases the Outlook application reference, then scans running processes for one named
    ''' OUTLOOK, compared upper-cased so case does not matter, and shows a notice if it finds one.
    ''' e.Cancel is never set, so the form closes in every branch.
    ''' </summary>
    Private Sub Main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        On Error Resume Next
        Dim MyResponse As Integer
        Dim IsOpen As Boolean = False
        Olapp = Nothing
        Dim MyProc() As Process
        MyProc = Process.GetProcesses()
        For Each p As Process In MyProc
            If UCase(p.ProcessName) = "OUTLOOK" Then
                IsOpen = True
                Exit For
            End If
        Next
        If IsOpen = True Then
            MyResponse = MsgBox("This will close the JalviLin / NetSuite integration." + vbCr + "Please Restart Outlook to load NetSuite Integration", MsgBoxStyle.OkOnly, "JalviLin")
            If MyResponse <> MsgBoxResult.Yes Then
                Exit Sub
            End If

        End If

    End Sub
    ''' <summary>
    ''' Runs the passes in a fixed order. Accounts come first because contacts and opportunities are
    ''' filtered on a non-null NSAccountID. Contacts come before notes because CheckContacts writes
    ''' NSContactID onto related notes. Resume Next lets a failing pass fall through to the next, so
    ''' one bad item does not end the tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckNewItemsTimer.Tick

        On Error Resume Next
        ' Syncing is cleared only by the last statement, and a failing line under Resume Next does
        ' not skip that reset.
        If Syncing Then Exit Sub
        Syncing = True
        ProcessText.Text = "Checking Items " + CStr(Now)
        ProcessText.Refresh()
        ' DoEvents pumps the message queue. A Tick that comes meanwhile finds Syncing set and
        ' leaves the running sync alone.
        Application.DoEvents()

        CheckOutlook(" Timer1 New items " + Err.Description)

        ProcessText.Text = "Checking Accounts " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckAccounts()
        CheckOutlook(Err.Description)

        ProcessText.Text = "Checking Contacts " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckContacts()
        CheckOutlook(Err.Description)

        ProcessText.Text = "Checking Opportunities " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckOpportunities()
        CheckOutlook(Err.Description)

        ProcessText.Text = "Checking Notes " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckContactNotes()
        CheckOutlook(Err.Description)
        CheckNotes()
        CheckOutlook(Err.Description)

        ProcessText.Text = "Checking Tasks " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckTasks()
        CheckOutlook(Err.Description)

        ProcessText.Text = "Checking Appointments " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckAppts()
        CheckOutlook(Err.Description)

        ProcessText.Text = "Checking Transactions " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        CheckNSTransactions()

        ProcessText.Text = "Ready ... Last Run " + CStr(Now)
        ProcessText.Refresh()
        Application.DoEvents()
        Syncing = False

    End Sub
    ''' <summary>
    ''' Uploads account posts in Hostfolder whose NSAccountID is still empty and whose Sync to
    ''' NetSuite property equals 1, using the subsidiary and employee IDs stored under the current
    ''' user's registry key.
    ''' </summary>
    Private Sub CheckAccounts()
        On Error Resume Next
        Dim ItemsFilter As String
        Dim FilteredItems As Outlook.Items
        CheckOutlook("Checking Accounts")


        ' A DASL filter on named user properties; %20 encodes the space in the property name Sync
        ' to NetSuite.
        ItemsFilter = "@SQL=(""http://schemas.microsoft.com/mapi/string/" + _
        "{00020329-0000-0000-C000-000000000046}/NSAccountID"" Is NULL And " + _
        """http://schemas.microsoft.com/mapi/string/" + _
        "{00020329-0000-0000-C000-000000000046}/Sync%20to%20NetSuite"" =1)"

        FilteredItems = Hostfolder.Items.Restrict(ItemsFilter)
        If TypeName(FilteredItems) = "Nothing" Then
            CheckOutlook("Items not found " + TypeName(FilteredItems))
            Exit Sub
        End If
        CheckOutlook("Accounts to Process " + FilteredItems.Count.ToString)

        ' CreateSubKey opens the key, creating it if absent. A missing value comes back as
        ' Nothing, and Convert.ToString turns that into "", so without a stored subsidiary ID the
        ' pass stops before uploading anything.
        Masterkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\SalesOutlook\" + "NetSuite")
        Dim MySubsidiaryID As String = Convert.ToString(Masterkey.GetValue("NetSuite SubsidiaryID"))
        Dim myEmployeeID As String = Convert.ToString(Masterkey.GetValue("NetSuiteEmployeeID"))
        If MySubsidiaryID = "" Then
            Exit Sub
        End If

        ProcessText.Text = "Uploading Accounts " + CStr(FilteredItems.Count)
        ProcessText.Refresh()
        Dim AccountName As String = ""
        Application.DoEvents()

        If FilteredItems.Count > 0 Then
            Dim HosItem As Outlook.PostItem = Nothing
            For Each HosItem In FilteredItems
                Dim MyResponse As String = ""
                Dim MyCustomerid As String = ""
                ProcessText.Text = "Uploading Account " & HosItem.UserProperties("Account Name").Value
                ProcessText.Refresh()
                Application.DoEvents()

                AccountName = HosItem.UserProperties("Account Name").Value
                ' Names longer than 32 characters are cut to their first 32. A 40-character name
                ' is sent as characters 1 to 32, while the Outlook item keeps the full name.
                If Len(AccountName) > 32 Then
                    AccountName = Mid(AccountName, 1, 32)
                End If
                ' If any one of these properties is missing, the whole statement is skipped,
                ' MyResponse stays "", and the item is tried again on the next tick.
                MyResponse = NSEntity.AddCustomerNS(AccountName,
                                                    HosItem.UserProperties("AccountAddress1").Value,
                                                    HosItem.UserProperties("AccountCity").Value,
                                                    HosItem.UserProperties("AccountState").Value,
                                                    HosItem.UserProperties("Accountzip").Value,
                                                    HosItem.UserProperties("AccountCountry").Value,
                                                    HosItem.UserProperties("AccountPhone").Value,
                                                    HosItem.UserProperties("Account Fax").Value,
                                                    MySubsidiaryID,
                                                    myEmployeeID,
                                                    WhoAmI,
                                                    HosItem.UserProperties("Account Status").Value)

                CheckOutlook("Adding Account " + Err.Description)
                CheckOutlook("MyID " + MyResponse)
                ' An empty response stores nothing, so the item still matches the filter and is
                ' retried later.
                If MyResponse <> "" Then
                    HosItem.UserProperties("NSAccountID").Value = MyResponse
                    HosItem.Save()
                    ' A response shorter than 15 characters is kept as the ID; for example, a
                    ' 5-character reply stays. A longer reply triggers a customer search by the
                    ' full account name, and the internalId of its first record overwrites
                    ' NSAccountID. Either way, the helper utility is started with a
                    ' semicolon-separated argument list naming the EntryID, the AccountID and the
                    ' properties to update, and Shell does not wait for it to finish.
                    If Len(MyResponse) < 15 Then
                        Shell("""" & IO.Path.Combine(Environment.GetEnvironmentVariable("ProgramFiles(x86)"), "JalviLin", "JalviLinUtility.exe") & """ Update;" & HosItem.EntryID & ";AccountID;" & HosItem.UserProperties("AccountID").Value & ";Account Profiles;" & "Account Manager,Team,Alignment,Account Name,NSAccountID", AppWinStyle.MinimizedFocus)
                    Else
                        Dim MySearch As com.netsuite.webservices.SearchResult = Nothing
                        MySearch = NSEntity.GetCustomerByName(HosItem.UserProperties("Account Name").Value)
                        HosItem.UserProperties("NSAccountID").Value = CType(MySearch.recordList(0), com.netsuite.webservices.Customer).internalId
                        HosItem.Save()
                        Shell("""" & IO.Path.Combine(Environment.GetEnvironmentVariable("ProgramFiles(x86)"), "JalviLin", "JalviLinUtility.exe") & """ Update;" & HosItem.EntryID & ";AccountID;" & HosItem.UserProperties("AccountID").Value & ";Account Profiles;" & "Account Manager,Team,Alignment,Account Name,NSAccountID", AppWinStyle.MinimizedFocus)

                    End If

                End If
            Next HosItem
        End If
    End Sub
    ''' <summary>
    ''' Uploads contacts in the Account Contacts subfolder that have an NSAccountID but no
    ''' NSContactID, so a contact waits until its own NSAccountID property is filled.
    ''' </summary>
    Private Sub CheckContacts()
        On Error Resume Next
        Dim ItemsFilter As String
        Dim FilteredItems As Outlook.Items

        ItemsFilter = "@SQL=(""http://schemas.microsoft.com/mapi/string/" + _
        "{00020329-0000-0000-C000-000000000046}/NSContactID"" IS NULL AND NOT(" + _
        """http://schemas.microsoft.com/mapi/string/" + _
        "{00020329-0000-0000-C000-000000000046}/" + _
        "NSAccountID"" IS NULL))"


        ' A missing subfolder makes this line fail, which leaves FilteredItems as Nothing and ends
        ' the pass.
        FilteredItems = Hostfolder.Folders("Account Contacts").Items.Restrict(ItemsFilter)
        If TypeName(FilteredItems) = "Nothing" Then
            Exit Sub
        End If

        'Get My Contacts
        ProcessText.Text = "Uploading Contacts " + CStr(FilteredItems.Count)
        ProcessText.Refresh()
        Dim MyAccountName As String = ""
        Application.DoEvents()

        If FilteredItems.Count > 0 Then
            Dim myhositem As Outlook.ContactItem = Nothing
            For Each myhositem In FilteredItems
                CheckOutlook(Err.Description)
                ProcessText.Text = "Uploading Contact " + myhositem.Subject
                ProcessText.Refresh()
                Application.DoEvents()
                Dim myContactid As String = ""
                Dim MyEmail As String = ""
                MyAccountName = myhositem.CompanyName
                ' The limit differs from accounts: a value of 33 or more characters is cut to 31,
                ' while a value of exactly 32 passes unchanged.
                If Len(MyAccountName) > 32 Then
                    MyAccountName = Mid(MyAccountName, 1, 31)
                End If
                ' Leaves MyEmail as "" for contacts with no Email1Address.
                If TypeName(myhositem.Email1Address) <> "Nothing" Then
                    MyEmail = myhositem.Email1Address.ToString
                End If
                Dim LastName As String = myhositem.LastName
                If Len(LastName) > 32 Then
                    LastName = Mid(LastName, 1, 31)
                End If
                myContactid = NSEntity.AddContactNS(MyAccountName,
                                                    myhositem.BusinessAddressStreet,
                                                    myhositem.BusinessAddressCity,
                                                    myhositem.BusinessAddressState,
                                                    myhositem.BusinessAddressPostalCode,
                                                    myhositem.BusinessAddressCountry,
                                                    myhositem.BusinessTelephoneNumber,
                                                    myhositem.BusinessFaxNumber,
                                                    myhositem.UserProperties("NSAccountID").Value,
                                                    MyEmail,
                                                    myhositem.FirstName,
                                                    LastName,
                                                    myhositem.JobTitle,
                                                    myhositem.MobileTelephoneNumber)

                If myContactid <> "" Then
                    Dim myNote As Outlook.PostItem
                    Dim MyContactName As String
                    ' Follows CheckAccounts: a reply under 15 characters is used directly. A
                    ' longer one triggers a lookup by first and last name, and the found
                    ' internalId replaces myContactid before it is written below.
                    If Len(myContactid) < 15 Then
                    Else

                        MyContactName = myhositem.FirstName + " " + LastName
                        Dim MySearch As com.netsuite.webservices.ReadResponse = Nothing
                        MySearch = NSEntity.GetContactByName(MyContactName)
                        myhositem.UserProperties("NSContactID").Value = CType(MySearch.record, com.netsuite.webservices.Contact).internalId
                        myhositem.Save()
                        myContactid = myhositem.UserProperties("NSContactID").Value
                    End If
                    myhositem.UserProperties("NSContactID").Value = myContactid
                    myhositem.Save()

                    'Now update related Notes to the NetSuite ContactID so they sync 
                    FilteredItems = Hostfolder.Folders("Notes").Items.Restrict("[ContactID]='" & myhositem.UserProperties("ContactID").Value & "'")
                    myNote = Nothing
                    For Each myNote In FilteredItems
                        Application.DoEvents()
                        myNote.UserProperties("NSContactID").Value = myContactid
                        myNote.Save()
                    Next myNote
                End If
            Next myhositem
        End If
    End Sub
    ''' <summary>
    ''' Uploads opportunities that have an NSAccountID but no NSOppID and stores the reply as
    ''' NSOppID. There is no length check here, so any non-empty reply is saved as the ID.
    ''' </summary>
    Private Sub CheckOpportunities()
        Dim ItemsFilter As String
        Dim FilteredItems As Outlook.Items
        On Error Resume Next
        ItemsFilter = "@SQL=(Not (""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSAccountID"" Is NULL) And " +
                      """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NSOppID"" IS NULL" +
                      ")"

        FilteredItems = Hostfolder.Folders("Opportunities").Items.Restrict(ItemsFilter)
        If FilteredItems.Count = 0 Then Exit Sub
        ProcessText.Text = "Uploading Opportunities " + CStr(FilteredItems.Count)
        ProcessText.Refresh()
        Application.DoEvents()
        If FilteredItems.Count > 0 Then
            Dim HosItem As Outlook.PostItem = Nothing
            For Each HosItem In FilteredItems
                Dim MyResponse As String = ""
                Dim MyOppName As String = ""
                ProcessText.Text = "Uploading Opportunity " & HosItem.UserProperties("Opportunity Name").Value
                ProcessText.Refresh()
                Application.DoEvents()
                ' The account is referenced through the NSAccountID stored on the opportunity
                ' itself, not looked up from the account post.
                MyResponse = NSEntity.AddOpportunityNS(HosItem.UserProperties("NSAccountID").Value,
                                                HosItem.UserProperties("Opportunity Name").Value,
                                                HosItem.UserProperties("Opportunity Status").Value,
                                                HosItem.UserProperties("Probability").Value,
                                                HosItem.UserProperties("TotalPurchase").Value,
                                                HosItem.UserProperties("Expected Close Date").Value)

                If MyResponse <> "" Then
                    HosItem.UserProperties("NSOppID").Value = MyResponse
                    HosItem.Save()
                End If
            Next HosItem
        End If
    End Sub
End Class
