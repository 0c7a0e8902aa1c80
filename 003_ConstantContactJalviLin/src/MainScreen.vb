' Provides an Outlook form that subscribes Outlook contacts to MailChimp audiences. Loading reads
' a saved API key from the registry. The menu handlers record the chosen flow in MyMenuItem and
' show the SelectList panel. Each time that panel is shown or hidden it rebuilds the audience
' table and the checklist. SelectLists_Click turns the checked names into audience ids, then walks
' the selected contacts, every row of the contact folder, or the senders of the selected mails,
' calling AssignSubscriberToGroup once per chosen audience. SelectList must have been shown first,
' because that is what sets manager and array.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports System.IO
Imports MailChimp.Net
Imports MailChimp.Net.Core
Imports MailChimp.Net.Interfaces
Imports MailChimp.Net.Models
Imports System.Net
Imports System.Data
Imports System.Collections.Generic

Public Class MainScreen
    ''' <summary>
    ''' API key as read from or saved to the registry; SelectList_Paint builds its manager from it,
    ''' and an empty string means no key has been saved yet.
    ''' </summary>
    Dim MyToken As String = ""
    ''' <summary>
    ''' Names the flow the user picked ("Selected Contacts", "All Contacts" or "Search Contacts");
    ''' SelectLists_Click and the back links branch on these exact strings.
    ''' </summary>
    Dim MyMenuItem As String = ""
    Dim _apiKey As String = "YOUR_API_KEY"
    ''' <summary>
    ''' Copied from MyToken whenever a key is loaded, saved or the main window repaints.
    ''' </summary>
    Dim _accessToken As String = ""
    ''' <summary>
    ''' Two-column audience table rebuilt by SelectList_Paint: column 0 holds the audience name,
    ''' column 1 its id, one row per audience, in the same order as the CTCTLists entries.
    ''' </summary>
    Dim array(0, 0)
    ''' <summary>
    ''' Ids of the audiences checked at the last SelectLists_Click; cleared and refilled on every
    ''' click.
    ''' </summary>
    Dim myCTCTList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Ends with a backslash, so file names are appended to it directly.
    ''' </summary>
    Dim specialfolder As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\"
    ''' <summary>
    ''' Replaced every time SelectList's visibility changes; CreateGroup, MetroLink2_Click and
    ''' AssignSubscriberToGroup use whatever instance is current.
    ''' </summary>
    Public manager As IMailChimpManager = Nothing
    Public mailChimpListCollection As Object

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Returns the audience names, each followed by "&lt;br&gt;", so lists named A and B give
    ''' "A&lt;br&gt;B&lt;br&gt;"; it replaces the shared manager with one built from a fixed key
    ''' string and asks for at most 50 lists.
    ''' </summary>
    Public Function GetMailChimpLists()
        Dim mylist As String = ""

        manager = New MailChimpManager("YOUR_MAILCHIMP_API_KEY")
        Dim listRequest As ListRequest = New ListRequest()
        listRequest.Limit = "50"

        ' Reading Result blocks the calling thread until the request finishes; a failed request
        ' surfaces when Result is read.
        Dim listTask As Task(Of IEnumerable(Of List)) = manager.Lists.GetAllAsync(listRequest)
        Dim mailchimpLists As IEnumerable(Of List) = listTask.Result
        Dim counter As Integer = 0
        For Each li As List In mailchimpLists
            mylist = mylist & li.Name & "<br>"
            counter += 1
        Next
        Return mylist
    End Function

    Private Sub MainScreen_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        On Error Resume Next
        ' When the key is missing GetValue returns Nothing, which VB string comparison treats as
        ' equal to "", so the key entry controls stay visible.
        MyToken = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "ConstantContactToken", "")

        ' With a key already stored, the four key entry controls are hidden so the user goes
        ' straight to the menu.
        If MyToken <> "" Then
            _accessToken = MyToken
            GetToken.Visible = False
            ConstantContactToken.Visible = False
            TokenText.Visible = False
            SaveToken.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Opens the MailChimp API key page in the default browser so the user can copy a key into the
    ''' text box.
    ''' </summary>
    Private Sub AccessCode_Click(sender As System.Object, e As System.EventArgs) Handles GetToken.Click
        On Error Resume Next

        Dim strOpenWebSite As String
        strOpenWebSite = "https://us20.admin.mailchimp.com/account/api/"
        System.Diagnostics.Process.Start(strOpenWebSite)
    End Sub

    ''' <summary>
    ''' Stores the typed key and updates MyToken at once, so the next SelectList refresh uses it
    ''' without restarting; then hides the entry controls.
    ''' </summary>
    Private Sub SaveToken_Click(sender As System.Object, e As System.EventArgs) Handles SaveToken.Click
        On Error Resume Next

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\JalviLin", "ConstantContactToken", ConstantContactToken.Text)
        MyToken = ConstantContactToken.Text
        _accessToken = ConstantContactToken.Text
        GetToken.Visible = False
        ConstantContactToken.Visible = False
        TokenText.Visible = False
        SaveToken.Visible = False
    End Sub

    ''' <summary>
    ''' Accepts both contact folders and mail folders ("IPM.Note"); in a mail folder
    ''' SelectLists_Click later looks up each sender among stored contacts. Showing SelectList fires
    ''' its VisibleChanged handler, which reloads the audience checklist.
    ''' </summary>
    Private Sub SelctedContacts_Click(sender As System.Object, e As System.EventArgs) Handles SelctedContacts.Click
        On Error Resume Next

        Dim fld As Outlook.Folder = CType(Globals.ThisAddIn.Application.ActiveExplorer.CurrentFolder, Outlook.Folder)
        Dim expl As Outlook.Explorer = Globals.ThisAddIn.Application.ActiveExplorer

        If fld.DefaultMessageClass = "IPM.Contact" Or fld.DefaultMessageClass = "IPM.Note" Then
            MyMenuItem = "Selected Contacts"
            MainWindow.Visible = False
            SelectEmailAll.Checked = False
            SelectEmailAll.Visible = True
            SelectList.Location = New Point(0, 58)
            SelectList.Visible = True
        Else
            MsgBox("You need to be in an Outlook Contacts Folder", MsgBoxStyle.OkOnly, "JalviLin")
        End If
        fld = Nothing
        expl = Nothing
    End Sub

    ''' <summary>
    ''' Only contact folders qualify here, because this flow reads every row of the current folder's
    ''' table; the select-all box is hidden since every item is processed anyway.
    ''' </summary>
    Private Sub AllContacts_Click(sender As System.Object, e As System.EventArgs) Handles AllContacts.Click
        On Error Resume Next

        Dim fld As Outlook.Folder = CType(Globals.ThisAddIn.Application.ActiveExplorer.CurrentFolder, Outlook.Folder)
        MyMenuItem = "All Contacts"

        If fld.DefaultMessageClass <> "IPM.Contact" Then
            MsgBox("You must be in a contacts folder.", MsgBoxStyle.OkOnly, "JalviLin")
            fld = Nothing
            Exit Sub
        End If

        MainWindow.Visible = False
        SelectEmailAll.Visible = False
        SelectList.Location = New Point(0, 58)
        SelectList.Visible = True
    End Sub

    ''' <summary>
    ''' Returns from the audience panel to the screen matching MyMenuItem. Hiding SelectList also
    ''' fires its VisibleChanged handler, so the audiences are fetched again.
    ''' </summary>
    Private Sub MetroLink5_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink5.Click
        On Error Resume Next

        SelectList.Visible = False
        Select Case MyMenuItem

            Case "Selected Contacts"
                MainWindow.Visible = True

            Case "Search Contacts"
                Search.Visible = True

            Case "All Contacts"
                MainWindow.Visible = True

        End Select
    End Sub

    ''' <summary>
    ''' Builds an audience named after NewGroupName, with fixed contact and campaign default values,
    ''' and starts the add request on the shared manager. It returns True once the request has been
    ''' started; because the task isn't awaited, the Try only sees errors raised while starting it.
    ''' </summary>
    Public Function CreateGroup(ListID As Object, GroupCategoryName As Object, NewGroupName As Object)

        Dim newList As New List()

        newList.Name = NewGroupName

        newList.Contact = New Contact()
        newList.Contact.Company = "Foo Inc."
        newList.Contact.Address1 = "123 Main St."
        newList.Contact.City = "Anytown"
        newList.Contact.State = "ME"
        newList.Contact.Zip = "04000"
        newList.Contact.Country = "US"

        newList.PermissionReminder = "You requested information."

        newList.CampaignDefaults = New CampaignDefaults()
        newList.CampaignDefaults.FromEmail = "info@company.example"
        newList.CampaignDefaults.FromName = "JalviLin"
        newList.CampaignDefaults.Subject = "JalviLin CRM"
        newList.CampaignDefaults.Language = "en/us"

        newList.EmailTypeOption = True

        Try
            Dim u As Task(Of List) = manager.Lists.AddOrUpdateAsync(newList)
        Catch
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Moves from the audience panel to the new-audience form; hiding SelectList triggers another
    ''' audience reload.
    ''' </summary>
    Private Sub MetroLink1_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink1.Click
        On Error Resume Next

        SelectList.Visible = False
        NewList.Location = New Point(0, 58)
        NewList.Visible = True
    End Sub

    ''' <summary>
    ''' Showing SelectList again refetches the audiences, which is how a newly created one can
    ''' appear in the checklist.
    ''' </summary>
    Private Sub MetroLink6_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink6.Click
        On Error Resume Next

        SelectList.Visible = True
        NewList.Visible = False
    End Sub

    ''' <summary>
    ''' Creates an audience from the form fields; only ListName is required and every other field is
    ''' passed through as typed.
    ''' </summary>
    Private Sub MetroLink2_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink2.Click
        On Error Resume Next
        Dim s As String = ""

        If ListName.Text = "" Then
            MsgBox("You must enter a List Name", MsgBoxStyle.OkOnly, "JalviLin")
            Exit Sub
        End If

        Dim newList As New List

        newList.Name = ListName.Text
        newList.Contact = New Contact
        newList.Contact.Company = MyCompany.Text
        newList.Contact.Address1 = MyStreet.Text
        newList.Contact.City = MyCity.Text
        newList.Contact.State = MyState.Text
        newList.Contact.Zip = MyZip.Text
        newList.Contact.Country = MyCountry.Text

        newList.PermissionReminder = "You requested information."

        newList.CampaignDefaults = New CampaignDefaults
        newList.CampaignDefaults.FromEmail = MyFromEmail.Text
        newList.CampaignDefaults.FromName = MyFromName.Text
        newList.CampaignDefaults.Subject = MySubject.Text
        newList.CampaignDefaults.Language = MyLanguage.Text

        newList.EmailTypeOption = True

        ' Sets the process-wide protocol to TLS 1.2; the same assignment precedes the requests in
        ' SelectLists_Click, AssignSubscriberToGroup and SelectList_Paint.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Dim newListTask As Task(Of List) = manager.Lists.AddOrUpdateAsync(newList)

        ' A nonzero Err.Number is truthy; under Resume Next any error from the lines above (for
        ' example manager still Nothing) lands here, and the panel switch below still runs.
        If Err.Number Then

            MsgBox(Err.Description)
        End If

        SelectList.Visible = True
        Me.NewList.Visible = False
    End Sub

    ''' <summary>
    ''' Returns a new random GUID as its 36-character hyphenated text; the empty Guid made by New is
    ''' overwritten at once.
    ''' </summary>
    Function GenerateID() As String
        On Error Resume Next

        Dim mycode As New Guid()
        mycode = Guid.NewGuid()
        Return (mycode.ToString())
    End Function

    ''' <summary>
    ''' Shows the search panel and records the flow so the back links return here.
    ''' </summary>
    Private Sub SearchContacts_Click(sender As System.Object, e As System.EventArgs) Handles SearchContacts.Click
        MyMenuItem = "Search Contacts"
        MainWindow.Visible = False
        Search.Location = New Point(0, 58)
        Search.Visible = True
    End Sub

    Private Sub MetroLink7_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink7.Click
        On Error Resume Next

        Search.Visible = False
        MainWindow.Visible = True
    End Sub

    ''' <summary>
    ''' Two phases: first the checked audience names are mapped to ids in myCTCTList, then contacts
    ''' are sent according to the folder type and MyMenuItem. Either way the panels end back on the
    ''' main window.
    ''' </summary>
    Private Sub SelectLists_Click(sender As System.Object, e As System.EventArgs) Handles SelectLists.Click
        On Error Resume Next
        Dim i As Integer
        Dim rng(0) As Object

        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        ' CheckedItems holds the audience names exactly as SelectList_Paint added them, so they
        ' compare directly with array column 0.
        rng(0) = CTCTLists.CheckedItems
        Dim myitem As Object = rng(0).item(0)
        myCTCTList.Clear()

        ' Every audience row is compared with every checked name. With rows ("News","a1") and
        ' ("Clients","b2") and only "Clients" checked, myCTCTList becomes {"b2"}; two audiences
        ' sharing a checked name both get added.
        For m As Integer = 0 To UBound(array)
            For x As Object = 0 To (rng(0).count - 1)
                If array(m, 0) = rng(0).item(x) Then
                    myCTCTList.Add(array(m, 1).ToString())
                End If
            Next
        Next

        ' Stops before any contact is sent when the first checked entry is empty.
        If rng(0).item(0) = "" Then
            MsgBox("You must select at least one list", MsgBoxStyle.OkOnly, "JalviLin")
            Exit Sub
        End If

        Dim myfolder As Outlook.Folder = CType(Globals.ThisAddIn.Application.ActiveExplorer.CurrentFolder, Outlook.Folder)
        Dim myexplorer As Outlook.Explorer = Globals.ThisAddIn.Application.ActiveExplorer
        Dim mySelectedItems As ListBox.SelectedIndexCollection
        Dim mySelectedItemsCount As Integer

        mySelectedItems = CTCTLists.SelectedIndices
        mySelectedItemsCount = mySelectedItems.Count     'get the number of selected items from the CTCT list

        ' First we check if we have a contact folder selected
        If myfolder.DefaultMessageClass = "IPM.Contact" Then
            ' If there is something selected in the folder then lets process these items
            Select Case MyMenuItem

                ' Each selected item is read as a ContactItem. Only its Email1Address, FirstName
                ' and LastName reach AssignSubscriberToGroup, once per audience in myCTCTList, and
                ' only when the address is not empty.
                Case "Selected Contacts"
                    Dim myContactItem As Outlook.ContactItem
                    NumberOfContacts.Text = "Number of Contacts to upload - " & myexplorer.Selection.Count
                    NumberOfContacts.Refresh()

                    ' Outlook's Selection collection is 1-based, so the loop runs from 1 to Count.
                    For i = 1 To myexplorer.Selection.Count
                        myContactItem = myexplorer.Selection(i)

                        ContactsLoading.Text = i & " of " & myexplorer.Selection.Count & " - " & myContactItem.Subject
                        Dim MyJobTitle As String = myContactItem.JobTitle
                        ' CRLF pairs are replaced before commas, each with one space, so
                        ' "Sales,\r\nEast" becomes "Sales  East" with two spaces.
                        MyJobTitle = Replace(MyJobTitle, vbCrLf, " ")
                        MyJobTitle = Replace(MyJobTitle, ",", " ")

                        Dim myPostalCode As String = myContactItem.BusinessAddressPostalCode
                        myPostalCode = Replace(myPostalCode, vbCrLf, " ")
                        myPostalCode = Replace(myPostalCode, ",", " ")

                        Dim myBusinessAddressCountry As String = myContactItem.BusinessAddressCountry
                        myBusinessAddressCountry = Replace(myBusinessAddressCountry, vbCrLf, " ")
                        myBusinessAddressCountry = Replace(myBusinessAddressCountry, ",", " ")

                        Dim myCompanyName As String = myContactItem.CompanyName
                        myCompanyName = Replace(myCompanyName, vbCrLf, " ")
                        myCompanyName = Replace(myCompanyName, ",", " ")

                        Dim myBusinessAddressState As String = myContactItem.BusinessAddressState
                        myBusinessAddressState = Replace(myBusinessAddressState, vbCrLf, " ")
                        myBusinessAddressState = Replace(myBusinessAddressState, ",", " ")

                        Dim myBusinessAddressCity As String = myContactItem.BusinessAddressCity
                        myBusinessAddressCity = Replace(myBusinessAddressCity, vbCrLf, " ")
                        myBusinessAddressCity = Replace(myBusinessAddressCity, ",", " ")

                        Dim myBusinessAddressStreet As String = myContactItem.BusinessAddressStreet
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbCrLf, " ")
                        ' Street text can hold lone CR or LF, so after CRLF pairs each single
                        ' break also becomes a space: "1 Main\nSuite 2" gives "1 Main Suite 2".
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbLf, " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbCr, " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, Chr(13), " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, Chr(10), " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, ",", " ")

                        If myContactItem.Email1Address <> "" Then           ' is there an email address - if so we need to process it

                            ' Walks array rather than myCTCTList so that each matching audience's
                            ' id and name are both at hand for the call.
                            For ctctlist As Integer = 0 To UBound(array)
                                If myCTCTList.Contains(CStr(array(ctctlist, 1))) Then
                                    ' Passes the audience id as ListID, an empty category and the
                                    ' audience name as GroupName.
                                    AssignSubscriberToGroup(array(ctctlist, 1), "", array(ctctlist, 0), myContactItem.Email1Address, myContactItem.FirstName, myContactItem.LastName)
                                End If
                            Next
                        End If
                    Next
                    myContactItem = Nothing
                Case "Search Contacts"

                Case "All Contacts"
                    ' Reads the folder through a Table holding only the listed columns instead of
                    ' opening each ContactItem.
                    Dim myTable As Outlook.Table
                    Dim myRow As Outlook.Row
                    Dim columns As Outlook.Columns

                    ' Get a Table object to enumerate contacts.
                    myTable = myfolder.GetTable

                    ' Remove all the columns in the table.
                    myTable.Columns.RemoveAll()

                    'Add just columns needed.
                    columns = myTable.Columns
                    columns.Add("Subject")
                    columns.Add("LastModificationTime")
                    ' Added by its property tag; the value of this column is the address passed to
                    ' AssignSubscriberToGroup below.
                    columns.Add("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f")
                    columns.Add("urn:schemas:contacts:givenName")
                    columns.Add("urn:schemas:contacts:sn")
                    columns.Add("urn:schemas:contacts:title")
                    columns.Add("urn:schemas:contacts:o")
                    columns.Add("urn:schemas:contacts:officetelephonenumber")
                    columns.Add("urn:schemas:contacts:street")
                    columns.Add("urn:schemas:contacts:l")
                    columns.Add("urn:schemas:contacts:st")
                    columns.Add("urn:schemas:contacts:mailingcountry")
                    columns.Add("urn:schemas:contacts:postalcode")
                    columns = Nothing

                    ' Enumerate the Table.
                    i = 1
                    ' GetNextRow advances until EndOfTable; i only drives the progress text, whose
                    ' total is the folder's item count.
                    While (Not myTable.EndOfTable)
                        myRow = myTable.GetNextRow()
                        ContactsLoading.Text = i & " of " & myfolder.Items.Count & " - " & myRow("Subject")
                        i += 1
                        Dim MyJobTitle As String = myRow("urn:schemas:contacts:title")
                        MyJobTitle = Replace(MyJobTitle, vbCrLf, " ")
                        MyJobTitle = Replace(MyJobTitle, ",", " ")

                        Dim myPostalCode As String = myRow("urn:schemas:contacts:postalcode")
                        myPostalCode = Replace(myPostalCode, vbCrLf, " ")
                        myPostalCode = Replace(myPostalCode, ",", " ")

                        ' Company name gets only the comma replacement, further down, not the CRLF
                        ' one.
                        Dim myCompanyName As String = myRow("urn:schemas:contacts:o")

                        Dim myBusinessAddressCity As String = myRow("urn:schemas:contacts:l")
                        myBusinessAddressCity = Replace(myBusinessAddressCity, vbCrLf, " ")
                        myBusinessAddressCity = Replace(myBusinessAddressCity, ",", " ")

                        Dim myBusinessAddressState As String = myRow("urn:schemas:contacts:st")
                        myBusinessAddressState = Replace(myBusinessAddressState, vbCrLf, " ")
                        myBusinessAddressState = Replace(myBusinessAddressState, ",", " ")

                        Dim myBusinessAddressCountry As String = myRow("urn:schemas:contacts:mailingcountry")
                        myBusinessAddressCountry = Replace(myBusinessAddressCountry, vbCrLf, " ")
                        myBusinessAddressCountry = Replace(myBusinessAddressCountry, ",", " ")

                        myCompanyName = Replace(myCompanyName, ",", " ")

                        Dim myBusinessAddressStreet As String = myRow("urn:schemas:contacts:street")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbCrLf, " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, ",", " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbLf, " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbCr, " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, Chr(13), " ")
                        myBusinessAddressStreet = Replace(myBusinessAddressStreet, Chr(10), " ")

                        ' TypeName gives "Nothing" when a row has no value in that column; this
                        ' guard comes before the comparison with "".
                        If TypeName(myRow("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f")) <> "Nothing" Then

                            If myRow("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f") <> "" Then

                                For x As Integer = 0 To UBound(array)
                                    If myCTCTList.Contains(CStr(array(x, 1))) Then
                                        AssignSubscriberToGroup(array(x, 1), "", array(x, 0), myRow("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"), myRow("urn:schemas:contacts:givenName"), myRow("urn:schemas:contacts:sn"))
                                    End If
                                Next
                            End If
                        End If
                        ' Overwrites the per-row progress text once the row has been processed.
                        ContactsLoading.Text = "Building Contacts upload file... - Please Wait"
                    End While
                    NumberOfContacts.Text = "Number of Contacts to upload - " & myfolder.Items.Count
                Case Else

            End Select
        Else
            ' In a mail folder, any earlier upload file is deleted first, then each selected
            ' mail's sender is looked up among the contacts of a folder named by registry values.
            If myfolder.DefaultMessageClass = "IPM.Note" Then
                If System.IO.File.Exists(specialfolder & "CTCTUpload.csv") Then
                    System.IO.File.Delete(specialfolder & "CTCTUpload.csv")
                End If

                Select Case MyMenuItem
                    Case "Selected Contacts"
                        Dim m As Outlook.MailItem
                        Dim MyContactItem As Outlook.ContactItem
                        For i = 1 To myexplorer.Selection.Count
                            ' Items are taken as MailItem; SenderEmailAddress and SenderName drive
                            ' the lookup and the progress text.
                            m = myexplorer.Selection(i)
                            'Sets up a variable for the registry
                            Dim objRegKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
                            'Gets the values out of the registry
                            Dim myAccountFolderID As String = Convert.ToString(objRegKey.GetValue("AccountProfileFolderID"))
                            Dim MyStore As String = Convert.ToString(objRegKey.GetValue("JalviLinStoreID"))
                            ' Finds the folder from its entry id and store id, both read from the
                            ' registry key above; the lookup then uses its "Account Contacts"
                            ' subfolder.
                            Dim myAccountFolder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(myAccountFolderID, MyStore)
                            Dim MySenderEmail As String = Replace(m.SenderEmailAddress, "'", "''")
                            Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" " & "Like '%" & MySenderEmail & "%' OR " & """http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" " & "Like '%" & MySenderEmail & "%' OR " & """http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" " & "Like '%" & MySenderEmail & "%'"
                            Dim myRestrictItems As Outlook.Items = myAccountFolder.Folders("Account Contacts").Items.Restrict(strFilter)

                            ContactsLoading.Text = i & " of " & myexplorer.Selection.Count & " - " & m.SenderName
                            Dim MyJobTitle As String = ""
                            Dim myPostalCode As String = ""
                            Dim myBusinessAddressCountry As String = ""
                            Dim myCompanyName As String = ""
                            Dim myBusinessAddressState As String = ""
                            Dim myBusinessAddressCity As String = ""
                            Dim myBusinessAddressStreet As String = ""
                            ' A sender with no matching contact is skipped and nothing is sent for
                            ' that mail.
                            If TypeName(myRestrictItems) = "Nothing" OrElse myRestrictItems.Count = 0 Then
                                Continue For
                            Else
                                ' When several contacts match, only the first in the restricted
                                ' collection (1-based) is used.
                                MyContactItem = myRestrictItems.Item(1)
                                ContactsLoading.Text = i & " of " & myexplorer.Selection.Count & " - " & m.SenderName
                                MyJobTitle = MyContactItem.JobTitle
                                MyJobTitle = Replace(MyJobTitle, vbCrLf, " ")
                                MyJobTitle = Replace(MyJobTitle, ",", " ")

                                myPostalCode = MyContactItem.BusinessAddressPostalCode
                                myPostalCode = Replace(myPostalCode, vbCrLf, " ")
                                myPostalCode = Replace(myPostalCode, ",", " ")

                                myBusinessAddressCountry = MyContactItem.BusinessAddressCountry
                                myBusinessAddressCountry = Replace(myBusinessAddressCountry, vbCrLf, " ")
                                myBusinessAddressCountry = Replace(myBusinessAddressCountry, ",", " ")

                                myCompanyName = MyContactItem.CompanyName
                                myCompanyName = Replace(myCompanyName, vbCrLf, " ")
                                myCompanyName = Replace(myCompanyName, ",", " ")

                                myBusinessAddressState = MyContactItem.BusinessAddressState
                                myBusinessAddressState = Replace(myBusinessAddressState, vbCrLf, " ")
                                myBusinessAddressState = Replace(myBusinessAddressState, ",", " ")

                                myBusinessAddressCity = MyContactItem.BusinessAddressCity
                                myBusinessAddressCity = Replace(myBusinessAddressCity, vbCrLf, " ")
                                myBusinessAddressCity = Replace(myBusinessAddressCity, ",", " ")

                                myBusinessAddressStreet = MyContactItem.BusinessAddressStreet
                                myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbCrLf, " ")
                                myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbLf, " ")
                                myBusinessAddressStreet = Replace(myBusinessAddressStreet, vbCr, " ")
                                myBusinessAddressStreet = Replace(myBusinessAddressStreet, Chr(13), " ")
                                myBusinessAddressStreet = Replace(myBusinessAddressStreet, Chr(10), " ")
                                myBusinessAddressStreet = Replace(myBusinessAddressStreet, ",", " ")

                                If MyContactItem.Email1Address <> "" Then           ' is there an email address - if so we need to process it

                                    For ctctlist As Integer = 0 To UBound(array)
                                        If myCTCTList.Contains(CStr(array(ctctlist, 1))) Then
                                            AssignSubscriberToGroup(array(ctctlist, 1), "", array(ctctlist, 0), MyContactItem.Email1Address, MyContactItem.FirstName, MyContactItem.LastName)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' Shows the selection size, which also counts mails skipped for having no
                        ' matching contact.
                        NumberOfContacts.Text = "Number of Contacts to upload - " & myexplorer.Selection.Count
                        MyContactItem = Nothing
                    Case "All Contacts"
                    Case Else
                End Select
                ' The mail-folder path leaves early, so it repeats the panel reset that follows
                ' the contact-folder path.
                SelectList.Visible = False
                Search.Visible = False
                MainWindow.Visible = True
                Exit Sub
            End If
        End If
        ' Hiding SelectList here fires its VisibleChanged handler, fetching the audiences once
        ' more.
        SelectList.Visible = False
        Search.Visible = False
        MainWindow.Visible = True
    End Sub

    ''' <summary>
    ''' Appends myline followed by a bare LF (not CRLF) to the upload file, opening the writer in
    ''' append mode and closing it on every call, so each line is written out before the method
    ''' returns.
    ''' </summary>
    Sub AddLine(ByVal myline As String)    ' adds a line to the export data file for upload to ctct
        On Error Resume Next

        Dim mylist As New List(Of String)
        Dim sw As New System.IO.StreamWriter(specialfolder & "CTCTUpload.csv", True)
        Dim strNewValues As String = String.Empty
        Dim myData As String = myline
        Dim df() As String = myData.Split(",")
        mylist.Add(df(0))
        strNewValues = strNewValues & myData & vbLf
        sw.Write(strNewValues)
        sw.Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Leaves the import panel for the screen that matches MyMenuItem.
    ''' </summary>
    Private Sub MetroLink4_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink4.Click
        On Error Resume Next

        RunImport.Visible = False

        Select Case MyMenuItem
            Case "Selected Contacts"
                SelectList.Visible = True
            Case "Search Contacts"
                Search.Visible = True
            Case "All Contacts"
                MainWindow.Visible = True

        End Select
        Exit Sub
    End Sub

    ''' <summary>
    ''' Leaves the import panel straight for the main window.
    ''' </summary>
    Private Sub MetroLink3_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink3.Click
        On Error Resume Next

        MainWindow.Visible = True
        RunImport.Visible = False
    End Sub

    ''' <summary>
    ''' Adds or updates one address in the audience whose id is ListID, with FNAME and LNAME merge
    ''' fields, and blocks on Result. It returns the member's text, or the exception text for a
    ''' MailChimpException; GroupCategoryName and GroupName are not read, and the callers here
    ''' ignore the return value.
    ''' </summary>
    Function AssignSubscriberToGroup(ListID, GroupCategoryName, GroupName, Email, Fname, LName)
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Try
            Dim myMember As New Member
            myMember.EmailAddress = Email
            ' StatusIfNew is assigned twice and the later value wins, so a new address is added as
            ' Subscribed, matching Status for existing ones.
            myMember.StatusIfNew = Status.Pending
            myMember.EmailType = "html"
            myMember.Status = Status.Subscribed
            myMember.StatusIfNew = Status.Subscribed

            myMember.MergeFields.Add("FNAME", Fname)
            myMember.MergeFields.Add("LNAME", LName)

            Dim u As Task(Of Member) = manager.Members.AddOrUpdateAsync(ListID, myMember, Nothing)

            Return (u.Result.ToString)
        Catch ex As MailChimpException
            Return (ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Returns from the search panel to the audience panel.
    ''' </summary>
    Private Sub MetroLink8_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink8.Click
        On Error Resume Next

        SelectList.Visible = True
        Search.Visible = False
    End Sub

    ''' <summary>
    ''' Runs each time the panel is shown or hidden, not on repaints, so the user's check marks
    ''' stay while the panel is up. It fetches the audiences again and rebuilds array and CTCTLists.
    ''' </summary>
    Private Sub SelectList_Paint(sender As System.Object, e As System.EventArgs) Handles SelectList.VisibleChanged
        On Error Resume Next

        ContactsLoading.Text = ""
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        ' A new manager is built from MyToken on every show or hide, so a key saved meanwhile
        ' takes effect on the next switch.
        manager = New MailChimpManager(MyToken)
        Err.Clear()
        Dim listRequest As ListRequest = New ListRequest()
        ' Asks for at most 500 audiences in one request.
        listRequest.Limit = "500"
        ' Go get the lists.
        Dim listTask As Task(Of IEnumerable(Of List)) = manager.Lists.GetAllAsync(listRequest)
        Dim mailchimpLists As IEnumerable(Of List) = listTask.Result

        Dim row As Integer = 0
        ' ReDim without Preserve drops the previous rows; three audiences give bounds array(2, 1).
        ' The checklist is cleared in the same step, so both stay in step.
        ReDim array(mailchimpLists.Count - 1, 1)
        CTCTLists.Items.Clear()
        For row = 0 To mailchimpLists.Count - 1
            ' Row n of array and entry n of CTCTLists come from the same element, which is what
            ' lets SelectLists_Click match checked names to ids.
            array(row, 0) = mailchimpLists.ElementAtOrDefault(row).Name
            array(row, 1) = mailchimpLists.ElementAtOrDefault(row).Id
            CTCTLists.Items.Add(mailchimpLists.ElementAtOrDefault(row).Name)
        Next
    End Sub

    ''' <summary>
    ''' Writes each DataRow as one line of comma-joined values with no surrounding quotes. The
    ''' replacements run in order: quotes doubled, commas become \, and newlines get a leading
    ''' backslash, then every backslash is doubled, so a,b ends up as a\\,b.
    ''' </summary>
    Private Function ConvertToCSV(dt As DataTable) As String
        On Error Resume Next

        Dim builder As New System.Text.StringBuilder()
        For Each r As DataRow In dt.Rows
            builder.AppendLine(String.Join(",", r.ItemArray.Select(
                             Function(i) i.ToString().Replace("""", """""").Replace(",", "\,").
                                Replace(System.Environment.NewLine, "\" & System.Environment.NewLine).
                                Replace("\", "\\")).ToArray))
        Next
        Return (builder.ToString())
    End Function

    ''' <summary>
    ''' Opens the upload file with whatever program the shell associates with .csv.
    ''' </summary>
    Private Sub MetroLink9_Click(sender As System.Object, e As System.EventArgs) Handles MetroLink9.Click
        On Error Resume Next

        Dim strOpenWebSite As String
        strOpenWebSite = specialfolder & "CTCTUpload.csv"
        System.Diagnostics.Process.Start(strOpenWebSite)
    End Sub

    ''' <summary>
    ''' Checking selects every item in the active Outlook view; unchecking leaves the selection as
    ''' it is.
    ''' </summary>
    Private Sub SelectEmailAll_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles SelectEmailAll.CheckedChanged
        On Error Resume Next

        If SelectEmailAll.Checked = True Then
            Globals.ThisAddIn.Application.ActiveExplorer.SelectAllItems()
        Else
        End If
    End Sub

    ''' <summary>
    ''' Repeats the load-time check on every repaint, so the key entry controls disappear once
    ''' MyToken is set by any path.
    ''' </summary>
    Private Sub MainWindow_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles MainWindow.Paint
        On Error Resume Next

        If MyToken <> "" Then
            _accessToken = MyToken
            GetToken.Visible = False
            ConstantContactToken.Visible = False
            TokenText.Visible = False
            SaveToken.Visible = False
        End If
    End Sub

    Private Sub PictureBox2_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub ContactsLoading_Click(sender As System.Object, e As System.EventArgs) Handles ContactsLoading.Click

    End Sub

    Private Sub ListName_Click(sender As System.Object, e As System.EventArgs) Handles ListName.Click

    End Sub

    Private Sub MetroTextBox1_Click(sender As System.Object, e As System.EventArgs) Handles MyCompany.Click

    End Sub
End Class
