' Builds an Outlook side panel that searches for an account or contact and then shows a tree of
' related items. Typing in TextBox1 searches the "Account Contacts" subfolder of hostfolder, or
' the host folder itself when "Account Profiles" is open. One match fills the detail labels and
' stores the account and contact IDs in shared fields. Up to 50 matches are listed in ComboBox1,
' and picking one writes the name back into the text box, which runs the search again. Each text
' change sets selectionchanged, so the next hover over TreeView1 rebuilds the tree from the stored
' IDs, once per change.
Imports Microsoft.Office.Interop
Imports ADODB


Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Fills the tree lazily on hover, not on selection, so the folder queries run only when the
    ''' user points at the tree. It groups Notes, Appointments, Tasks, Opportunities, Customer
    ''' Service, Sticky Notes and Contacts, and stores each item's EntryID in its node Tag.
    ''' </summary>
    Private Sub TreeView1_MouseHover(sender As Object, e As EventArgs) Handles TreeView1.MouseHover
        ' Any failure, such as a missing image file, a missing subfolder or a COM call that fails,
        ' skips to the next statement. A group whose folder cannot be found may then add no node
        ' instead of aborting the whole rebuild.
        On Error Resume Next

        Dim apppath As String
        ' Checks the 32-bit Program Files variable first and falls back to ProgramFiles when it is
        ' empty, so the same images folder is found on 32-bit and 64-bit Windows.
        apppath = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        If apppath = "" Then
            apppath = System.Environment.GetEnvironmentVariable("ProgramFiles")
        End If
        apppath = apppath & "\JalviLin\"

        ' The image list is built only once. Its order fixes the ImageIndex values used below: 0
        ' note, 1 customer service, 2 opportunity, 3 calendar, 4 contact, 5 logo, 6 contacts, 7
        ' sticky note, 8 task.
        If TreeView1.ImageList Is Nothing Then
        Dim mylist As New ImageList
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\Note.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\customer-service-icon.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\Opp.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\calendar.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\contact.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\logo.ico"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\contacts.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\StickyNotes.png"))
        mylist.Images.Add(Image.FromFile(apppath & "JalviLin SidePanel\Images\Task.png"))

        TreeView1.ImageList = mylist
        End If
        ' Index 5 is the logo image, so every selected node shows the logo instead of its group
        ' icon.
        TreeView1.SelectedImageIndex = 5

        ' The joined string is empty only when all three IDs are empty, so the hover does nothing
        ' until a search has picked an account, contact or opportunity.
        If MyCurrentAccountID & MyCurrentContactID & MyCurrentOpptID = "" Then Exit Sub
        ' TextBox1_TextChanged sets this flag. Clearing it here means repeated hovers reuse the
        ' tree until the search text changes again.
        If selectionchanged = True Then
            selectionchanged = False
            TreeView1.Nodes.Clear()
            TreeView1.DataBindings.Clear()



            ' Myd holds a contact ID only after a single-contact match. An account-profile match
            ' sets it to "", so the filter uses AccountID then, and ContactID otherwise.
            If Myd = "" Then
                ' When FTI is 1, the DASL query uses ci_phrasematch, a content-index search;
                ' otherwise it uses a LIKE substring match. Both escape single quotes by doubling
                ' them, so O'Neil becomes 'O''Neil' inside the literal.
                If FTI = 1 Then
                    myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID" & Chr(34) _
                                               & " ci_phrasematch " & Chr(39) & "%" & Replace(MyCurrentAccountID, "'", "''") & "%" & Chr(39)
                Else
                    myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID" & Chr(34) _
                                               & " like " & Chr(39) & "%" & Replace(MyCurrentAccountID, "'", "''") & "%" & Chr(39)

                End If
            Else
                If FTI = 1 Then
                    myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID" & Chr(34) _
                                               & " ci_phrasematch " & Chr(39) & "%" & Replace(Myd, "'", "''") & "%" & Chr(39)
                Else
                    myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID" & Chr(34) _
                           & " like " & Chr(39) & "%" & Replace(Myd, "'", "''") & "%" & Chr(39)
                End If
            End If
            Dim notesFolder As Outlook.MAPIFolder
            notesFolder = hostfolder.Folders("Notes")

            Dim mynotes As Outlook.Items
            ' The notes Restrict result is passed to the COM MAPITable object, and its SQL result
            ' decides the final order: LastModificationTime descending, not the Received sort
            ' applied here.
            mynotes = notesFolder.Items.Restrict(myFilter)
            mynotes.Sort("[Received]", True)

            Dim Args(0) As Object
            Dim COMObj As Object
            Dim retValue As ADODB.Recordset
            ' The object is created late-bound by ProgID, so its Item, ExecSQL and RowCount
            ' members are resolved only at run time. The recordset columns are 0
            ' LastModificationTime, 1 EntryID, 2 Subject and 3 the Type property.
            COMObj = CreateObject("JalviLinOMG.MAPITable", "")
            COMObj.Item = mynotes
            retValue = COMObj.ExecSQL("SELECT LastModificationTime, EntryID, Subject, " & Chr(34) _
                    & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Type" _
                    & Chr(34) & " from Folder order by LastModificationTime desc")

            Dim myloop As Integer = 0
            If COMObj.RowCount > 0 Then
                Dim myitem As TreeNode = TreeView1.Nodes.Add("Notes")
                myitem.ImageIndex = 0
                retValue.MoveFirst()

                Dim mm As Integer
                mm = COMObj.RowCount
                myloop = 1
                ' RowCount drives the loop instead of the recordset's EOF. Outlook counting starts
                ' at 1 while TreeNode children start at 0, which is why every child is addressed
                ' as myloop - 1.
                While myloop <= mm
                    ' Node text takes the form date - Type-Subject, and the Tag holds the EntryID
                    ' so another handler can open the item.
                    myitem.Nodes.Add(retValue.Fields(0).Value.ToShortDateString & " - " & retValue.Fields(3).Value & "-" & retValue.Fields(2).Value)
                    myitem.Nodes.Item(myloop - 1).Tag = retValue.Fields(1).Value.ToString
                    myitem.Nodes.Item(myloop - 1).ImageIndex = 0
                    retValue.MoveNext()
                    myloop = myloop + 1
                End While
                myitem = Nothing
            End If
            notesFolder = Nothing
            mynotes = Nothing
            COMObj = Nothing

            Dim calendarFolder As Outlook.MAPIFolder
            ' Appointments and tasks come from the user's default Calendar and Tasks folders, not
            ' from hostfolder. The same account or contact filter is reused there.
            calendarFolder = Globals.ThisAddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
            Dim Appointments As Outlook.Items
            Appointments = calendarFolder.Items.Restrict(myFilter)
            Appointments.Sort("Start", True)

            If Appointments.Count > 0 Then
                Dim myitem As TreeNode = TreeView1.Nodes.Add("Appointments")
                myitem.ImageIndex = 3
                Dim mm As Integer
                mm = Appointments.Count
                myloop = 1
                While myloop <= mm
                    ' Start comes through late binding, so it is turned into text with the current
                    ' culture's date format.
                    myitem.Nodes.Add(Appointments.Item(myloop).Start & "-" & Appointments.Item(myloop).Subject)
                    myitem.Nodes.Item(myloop - 1).Tag = Appointments.Item(myloop).EntryID.ToString
                    myitem.Nodes.Item(myloop - 1).ImageIndex = 3
                    myloop = myloop + 1
                End While
                myitem = Nothing
            End If
            calendarFolder = Nothing
            Appointments = Nothing

            Dim tasksFolder As Outlook.MAPIFolder
            tasksFolder = Globals.ThisAddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)
            Dim Tasks As Outlook.Items
            Tasks = tasksFolder.Items.Restrict(myFilter)
            Tasks.Sort("DueDate", True)

            If Tasks.Count > 0 Then
                Dim myitem As TreeNode = TreeView1.Nodes.Add("Tasks")
                myitem.ImageIndex = 8
                Dim mm As Integer
                mm = Tasks.Count
                myloop = 1
                While myloop <= mm
                    myitem.Nodes.Add(Tasks.Item(myloop).DueDate & "-" & Tasks.Item(myloop).Subject)
                    myitem.Nodes.Item(myloop - 1).Tag = Tasks.Item(myloop).EntryID.ToString
                    myitem.Nodes.Item(myloop - 1).ImageIndex = 8
                    myloop = myloop + 1
                End While
                myitem = Nothing
            End If
            calendarFolder = Nothing
            Appointments = Nothing


            Dim opportunitiesFolder As Outlook.MAPIFolder
            opportunitiesFolder = hostfolder.Folders.Item("Opportunities")
            Dim myoppts As Outlook.Items
            myoppts = opportunitiesFolder.Items.Restrict(myFilter)
            If myoppts.Count > 0 Then
                Dim myitem As TreeNode = TreeView1.Nodes.Add("Opportunities")
                myitem.ImageIndex = 2
                Dim mm As Integer
                mm = myoppts.Count
                myloop = 1
                ' Opportunities are not sorted. The check after each add stops the loop once
                ' myloop passes 20, so at most 21 children are shown; customer service and sticky
                ' notes use the same limit.
                While myloop <= mm
                    ' The opportunity label comes from the "Opportunity Name" user property. A
                    ' missing property fails here and, under Resume Next, moves on to the next
                    ' statement.
                    myitem.Nodes.Add(myoppts.Item(myloop).userproperties("Opportunity Name").value)
                    myitem.Nodes.Item(myloop - 1).Tag = myoppts.Item(myloop).EntryID.ToString
                    myitem.Nodes.Item(myloop - 1).ImageIndex = 2

                    If myloop > 20 Then
                        Exit While
                    End If
                    myloop = myloop + 1
                End While
                myitem = Nothing
            End If
            opportunitiesFolder = Nothing
            myoppts = Nothing

            Dim customerServiceFolder As Outlook.MAPIFolder
            customerServiceFolder = hostfolder.Folders.Item("Customer Service")
            Dim myinquiry As Outlook.Items

            myinquiry = customerServiceFolder.Items.Restrict(myFilter)
            myinquiry.Sort("[Received]", True)
            If myinquiry.Count > 0 Then
                Dim myitem As TreeNode = TreeView1.Nodes.Add("Customer Service")
                myitem.ImageIndex = 1
                Dim mm As Integer
                mm = myinquiry.Count
                myloop = 1
                While myloop <= mm
                    myitem.Nodes.Add(myinquiry.Item(myloop).userproperties("Inquiry Type").value & "-" & myinquiry.Item(myloop).subject)
                    myitem.Nodes.Item(myloop - 1).Tag = myinquiry.Item(myloop).EntryID.ToString
                    myitem.Nodes.Item(myloop - 1).ImageIndex = 1
                    If myloop > 20 Then
                        Exit While
                    End If
                    myloop = myloop + 1
                End While
                myitem = Nothing
            End If
            customerServiceFolder = Nothing
            myinquiry = Nothing


            ' Sticky notes and contacts use a second filter that always uses AccountID, never
            ' ContactID. It has no % wildcards, so with FTI other than 1 it is an exact = match
            ' instead of a substring match.
            If FTI = 1 Then
                myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID" & Chr(34) _
                      & " ci_phrasematch " & Chr(39) & Replace(MyCurrentAccountID, "'", "''") & Chr(39)
            Else
                myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID" & Chr(34) _
                      & " = " & Chr(39) & Replace(MyCurrentAccountID, "'", "''") & Chr(39)
            End If

            Dim stickyNotesFolder As Outlook.MAPIFolder
            stickyNotesFolder = hostfolder.Folders.Item("Sticky Notes")

            Dim newnotes As Outlook.Items
            newnotes = stickyNotesFolder.Items.Restrict(myFilter)
            If newnotes.Count > 0 Then
                Dim myitem As TreeNode = TreeView1.Nodes.Add("Sticky Notes")
                myitem.ImageIndex = 7
                Dim mm As Integer
                mm = newnotes.Count
                myloop = 1
                While myloop <= mm
                    myitem.Nodes.Add(newnotes.Item(myloop).subject)
                    myitem.Nodes.Item(myloop - 1).Tag = newnotes.Item(myloop).EntryID.ToString
                    myitem.Nodes.Item(myloop - 1).ImageIndex = 7
                    If myloop > 20 Then
                        Exit While

                    End If
                    myloop = myloop + 1
                End While
                myitem = Nothing
            End If
            stickyNotesFolder = Nothing
            newnotes = Nothing

            ' Contacts are listed only when an account ID is known. Their group node uses image 6
            ' while each contact child uses image 4.
            If MyCurrentAccountID <> "" Then
                Dim mycontactfolder As Outlook.MAPIFolder
                mycontactfolder = hostfolder.Folders.Item("Account Contacts")
                Dim mycontacts As Outlook.Items
                mycontacts = mycontactfolder.Items.Restrict(myFilter)
                If mycontacts.Count > 0 Then
                    Dim myitem As TreeNode = TreeView1.Nodes.Add("Contacts")
                    myitem.ImageIndex = 6
                    Dim mm As Integer
                    mm = mycontacts.Count
                    myloop = 1
                    While myloop <= mm
                        myitem.Nodes.Add(mycontacts.Item(myloop).firstname & " " & mycontacts.Item(myloop).lastname)
                        myitem.Nodes.Item(myloop - 1).Tag = mycontacts.Item(myloop).EntryID.ToString
                        myitem.Nodes.Item(myloop - 1).ImageIndex = 4

                        myloop = myloop + 1
                    End While
                    myitem = Nothing
                End If
            End If
            stickyNotesFolder = Nothing
            newnotes = Nothing
            mycontact = Nothing

        End If

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' Clicking into the search box empties the previous suggestion list. Any error from Clear is
    ''' swallowed.
    ''' </summary>
    Private Sub TextBox1_Click(sender As Object, e As EventArgs) Handles TextBox1.Click
        Try
            ComboBox1.Items.Clear()
        Catch

        End Try
    End Sub

    Private Sub TextBox1_Enter(sender As Object, e As EventArgs) Handles TextBox1.Enter


    End Sub
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress

    End Sub

    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp

    End Sub

    ''' <summary>
    ''' Runs on every change to the text, including text written by ComboBox1_SelectedIndexChanged.
    ''' It resets the shared IDs and search state first, so a search that fails or finds several
    ''' matches leaves no stale account or contact selected.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        Dim accountName As String = ""
        Dim fullName As String = ""
        Dim emailAddress As String = ""
        Dim phone As String = ""
        Dim mobile As String = ""
        Dim street As String = ""
        Dim city As String = ""
        Dim state As String = ""
        Dim zip As String = ""
        ' Tells TreeView1_MouseHover to rebuild the tree on its next hover.
        selectionchanged = True
        Dim myChoice As String = ""
        myFilter = ""

        Label7.Text = ""
        ComboBox1.Visible = False

        ComboBox1.Items.Clear()


        If olExplore.CurrentFolder.Name <> Globals.ThisAddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
            If olExplore.CurrentFolder.Name = "Account Profiles" Or olExplore.CurrentFolder.Name = "Account Contacts" Or olExplore.CurrentFolder.Name = "Opportunities" Then
            Else
                Dim itemType As Double
                Try
                    itemType = olExplore.CurrentFolder.DefaultItemType
                    itemType = CDbl("IPM.Note")
                Catch
                End Try
            End If
        End If

        Try
            ' TypeName returns "Nothing" for an unset object reference. hostfolder is then looked
            ' up once from FolderID and StoreID, and later calls reuse it.
            If TypeName(hostfolder) = "Nothing" Then
                hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
            End If

            Dim myFolder As Outlook.Folder
            myFolder = hostfolder.Folders.Item("Account Contacts")
            Dim myitems As Outlook.Items = Nothing
            myChoice = TextBox1.Text
            mycurrentitemid = ""
            MyCurrentAccountID = ""
            MyCurrentContactID = ""

            PictureBox8.Visible = False


            ' In the Inbox and the three CRM folders, the text is matched as a substring of either
            ' the Account Name user property or the contact's common name. An empty box gives '%%'
            ' and so matches every contact.
            If olExplore.CurrentFolder.Name = Globals.ThisAddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Or olExplore.CurrentFolder.Name = "Account Contacts" Or olExplore.CurrentFolder.Name = "Account Profiles" Or olExplore.CurrentFolder.Name = "Opportunities" Then
                myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name" & Chr(34) _
                      & " Like " & Chr(39) & "%" & Replace(myChoice, "'", "''") _
                               & "%" & Chr(39) & " OR " & Chr(34) & "urn:schemas:contacts:cn" & Chr(34) & " Like " & Chr(39) & "%" & Replace(myChoice, "'", "''") & "%" + Chr(39)
                Try
                    myitems = hostfolder.Folders("Account Contacts").Items.Restrict(myFilter)
                Catch ex As Exception
                End Try

                ' Label7 shows the match count; the single-match branch below clears it again.
                Label7.Text = myitems.Count.ToString

                ' Only an exact single match sets the shared IDs. Myd is set to the contact ID,
                ' which makes the hover filter by ContactID instead of AccountID.
                If myitems.Count = 1 Then

                    ComboBox1.Visible = False
                    mycontact = myitems.Item(1)

                    accountName = mycontact.CompanyName
                    fullName = mycontact.FullName
                    emailAddress = mycontact.Email1Address
                    phone = mycontact.BusinessTelephoneNumber
                    mobile = mycontact.MobileTelephoneNumber
                    street = mycontact.BusinessAddressStreet
                    city = mycontact.BusinessAddressCity
                    state = mycontact.BusinessAddressState
                    zip = mycontact.BusinessAddressPostalCode
                    mycurrentitemid = mycontact.EntryID
                    MyCurrentAccountID = mycontact.UserProperties.Item("AccountID").Value
                    MyCurrentContactID = mycontact.UserProperties.Item("ContactID").Value

                    Myd = mycontact.UserProperties.Item("ContactID").Value

                End If

            End If

            ' In Account Profiles this second search replaces the contact results with an exact
            ' Account Name match on the host folder's own items. Myd is set to "", so the hover
            ' then filters by AccountID.
            If olExplore.CurrentFolder.Name = "Account Profiles" Then
                myFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name" & Chr(34) _
                  & " = " & Chr(39) & Replace(myChoice, "'", "''") + Chr(39)
                myitems = hostfolder.Items.Restrict(myFilter)
                If myitems.Count = 1 Then
                    ComboBox1.Visible = False
                    mypost = myitems.Item(1)
                    accountName = mypost.UserProperties.Item("Account Name").Value
                    fullName = ""
                    phone = mypost.UserProperties.Item("AccountPhone").Value
                    mobile = ""
                    street = mypost.UserProperties.Item("AccountAddress1").Value
                    city = mypost.UserProperties.Item("AccountCity").Value
                    state = mypost.UserProperties.Item("AccountState").Value
                    zip = mypost.UserProperties.Item("Accountzip").Value
                    mycurrentitemid = mypost.EntryID
                    MyCurrentAccountID = mypost.UserProperties.Item("AccountID").Value
                    Myd = ""
                    LinkLabel1.Text = ""
                    Label2.Text = ""
                End If
            End If

            ' With 50 or fewer matches the combo is filled. The 1-based index follows Outlook
            ' Items. Zero matches still shows an empty combo, and the single-match block below
            ' hides it again.
            If myitems.Count <= 50 Then
                ComboBox1.Items.Clear()
                ComboBox1.Visible = True
                For i As Integer = 1 To myitems.Count
                    If olExplore.CurrentFolder.Name = "Account Profiles" Then
                        ComboBox1.Items.Add(myitems.Item(i).subject)
                    End If
                    If olExplore.CurrentFolder.Name = Globals.ThisAddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Or olExplore.CurrentFolder.Name = "Account Contacts" Then

                        ' TryCast returns Nothing for an item that is not a ContactItem. Reading
                        ' FullName from it then throws, and the outer Catch ends the handler
                        ' without filling the labels.
                        ComboBox1.Items.Add(TryCast(myitems.Item(i), Outlook.ContactItem).FullName)
                    End If

                Next
                ComboBox1.Visible = True
            End If
            ' Fills the detail labels from the locals set by the single-match branch that ran. For
            ' example, city Austin, state TX and zip 78701 show as "Austin, TX 78701".
            If myitems.Count = 1 Then
                ComboBox1.Visible = False
                Try
                    LinkLabel1.Text = fullName
                Catch
                End Try
                Try
                    LinkLabel3.Text = accountName
                Catch

                End Try
                Try
                    Label2.Text = emailAddress
                Catch

                End Try
                Try
                    Label3.Text = phone
                Catch

                End Try
                Try
                    Label4.Text = mobile
                Catch

                End Try
                Try
                    Label5.Text = street
                Catch

                End Try
                Try
                    Label6.Text = city + ", " + state + " " + zip
                Catch

                End Try
                Label7.Text = ""
            End If
            ' An empty search box also clears the count, even though the empty LIKE pattern
            ' matched every contact.
            If TextBox1.Text = "" Then

                Label7.Text = ""

            End If
            ' Drops the references to the Outlook items and clears the shared myFilter, mycontact
            ' and mypost fields. The IDs set above stay for the hover handler.
            myitems = Nothing
            mycontact = Nothing
            emailAddress = Nothing
            myChoice = Nothing
            myFilter = Nothing
            mypost = Nothing
        Catch ex As Exception
        End Try

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Writing to TextBox1 raises TextBox1_TextChanged, which searches again with the chosen
        ' name. A name that appears inside other names can still return several matches instead of
        ' one.
        Me.TextBox1.Text = Me.ComboBox1.SelectedItem
    End Sub

    Private Sub ComboBox1_TextChanged(sender As Object, e As EventArgs) Handles ComboBox1.TextChanged
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so no event in this file is bound to it.
    ''' </summary>
    Private Sub Label9_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub TreeView1_CursorChanged(sender As Object, e As EventArgs) Handles TreeView1.CursorChanged

    End Sub


End Class
