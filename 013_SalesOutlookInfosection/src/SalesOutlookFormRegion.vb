' On the first mouse hover over the tree view, this code fills it with Outlook items tied to the
' current account or contact: notes, appointments, tasks, opportunities, customer service records,
' sticky notes and account contacts. One DASL filter is built from the contact ID, or from the
' account ID when there is no contact ID, and it is reused across the first five folders. The
' filter is then rebuilt on the account ID for sticky notes and contacts. A group node is added
' only when its restricted item set is non-empty. The class-level mousehovered flag keeps later
' hovers from rebuilding the tree.
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports SalesOutlook_Info_section.Globals
Imports System.Globalization
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.FileIO

Partial Public Class SalesOutlookFormRegion

    Private Sub TreeView1_MouseHover(sender As Object, e As EventArgs) Handles TreeView1.MouseHover
        ' Any failure, such as a missing image file, a missing subfolder or an absent user
        ' property, moves on to the next statement instead of ending the handler, so the tree can
        ' end up partly filled.
        On Error Resume Next
        ' The flag is set only at the very end, so an early exit on empty IDs below leaves it
        ' False and the next hover tries again.
        If mousehovered Then Exit Sub

        Dim _PF As String
        ' ProgramFiles(x86) is defined only on 64-bit Windows; the fallback covers 32-bit systems,
        ' where the variable is empty.
        _PF = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        If _PF = "" Then _PF = System.Environment.GetEnvironmentVariable("ProgramFiles")
        _PF = _PF & "\SalesOutlook\"

        Dim imglist = New ImageList()

        ' The order of these Add calls fixes the ImageIndex values used below: 0 note, 1 customer
        ' service, 2 opportunity, 3 calendar, 4 contact, 5 logo, 6 contacts, 7 sticky note, 8
        ' task.
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\Note.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\customer-service-icon.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\Opp.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\calendar.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\contact.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\logo.ico"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\contacts.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\StickyNotes.png"))
        imglist.Images.Add(Image.FromFile(_PF & "SalesOutlook SidePanel\Images\Task.png"))

        TreeView1.ImageList = imglist

        ' Selected nodes show the logo image at index 5, whatever their group.
        TreeView1.SelectedImageIndex = 5

        MyCurrentAccountID = CurrentAID.Text
        MyCurrentContactID = CurrentCID.Text
        Myd = CurrentCID.Text

        ' MyCurrentOpptID is not assigned here, so its existing value takes part; for example,
        ' account "A1" with contact "" joins to "A1", which is not empty, and the build goes on.
        If MyCurrentAccountID & MyCurrentContactID & MyCurrentOpptID = "" Then Exit Sub

        selectionchanged = False

        TreeView1.Nodes.Clear()
        ' Clearing the old nodes first keeps groups from being added twice when the tree is
        ' rebuilt.
        TreeView1.DataBindings.Clear()

        ' A non-empty contact ID takes priority over the account ID. Single quotes are doubled to
        ' keep the DASL literal intact, so O'Neil becomes O''Neil. FTI = 1 switches from exact
        ' equality to ci_phrasematch.
        If Myd = "" Then
            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" ci_phrasematch '" & Replace(MyCurrentAccountID, "'", "''") & "'"
            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" = '" & Replace(MyCurrentAccountID, "'", "''") & "'"
            End If
        Else
            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" ci_phrasematch '" & Replace(Myd, "'", "''") & "'"
            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & Replace(Myd, "'", "''") & "'"
            End If
        End If

        Dim myFolder As MAPIFolder
        Dim myItems As [Items]
        myFolder = hostfolder.Folders("Notes")
        myItems = myFolder.Items.Restrict(myFilter)
        myItems.Sort("[Received]", True)
        Dim myargs(0) As Object

        Dim dataSet As ADODB.Recordset

        Dim u = 0

        ' The ExecSQL result fields follow the SELECT order: 0 LastModificationTime, 1 EntryID, 2
        ' Subject, 3 the Type property. RowCount gives the number of rows to read.
        Dim myTable = CreateObject("SalesOutlookOMG.MAPITable")
        myTable.Item = myItems
        dataSet = myTable.ExecSQL("SELECT LastModificationTime, EntryID, Subject, ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Type"" from Folder order by LastModificationTime desc")

        Dim myAppointmentsFolder As MAPIFolder
        Dim myappointmentitems As [Items]
        Dim mytaskfolder As MAPIFolder
        Dim mytaskitems As [Items]

        If myTable.RowCount > 0 Then
            Dim myParent As TreeNode
            myParent = TreeView1.Nodes.Add("Notes")
            myParent.ImageIndex = 0
            dataSet.MoveFirst()
            Dim imax As Integer
            imax = myTable.RowCount
            u = 1
            While u <= imax
                ' Node text is "date - type-subject". u counts from 1, but TreeNode collections
                ' are zero-based, hence Nodes(u - 1). The EntryID is kept in Tag to identify the
                ' item.
                myParent.Nodes.Add(dataSet.Fields(0).Value.ToShortDateString & " - " & dataSet.Fields(3).Value & "-" & dataSet.Fields(2).Value)
                myParent.Nodes(u - 1).Tag = dataSet.Fields(1).Value.ToString
                myParent.Nodes(u - 1).ImageIndex = 0
                dataSet.MoveNext()
                u = u + 1
            End While
            myParent = Nothing
        End If

        myFolder = Nothing
        myItems = Nothing
        myTable = Nothing

        myAppointmentsFolder = Globals.ThisAddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar)
        ' The same contact-or-account filter is applied to the default Calendar, with the newest
        ' start times first.
        myappointmentitems = myAppointmentsFolder.Items.Restrict(myFilter)
        myappointmentitems.Sort("Start", True)

        If myappointmentitems.Count > 0 Then
            Dim myParent1 As TreeNode
            myParent1 = TreeView1.Nodes.Add("Appointments")
            myParent1.ImageIndex = 3
            Dim imax1 As Integer
            imax1 = myappointmentitems.Count
            u = 1
            While u <= imax1
                ' Outlook Items collections are indexed from 1, which is why u runs from 1 to
                ' Count.
                myParent1.Nodes.Add(myappointmentitems(u).Start & "-" & myappointmentitems(u).Subject)
                myParent1.Nodes(u - 1).Tag = myappointmentitems(u).EntryID.ToString
                myParent1.Nodes(u - 1).ImageIndex = 3
                u = u + 1
            End While
            myParent1 = Nothing
        End If

        myAppointmentsFolder = Nothing
        myappointmentitems = Nothing

        ' Tasks come from the default Tasks folder and are ordered by due date, descending.
        mytaskfolder = Globals.ThisAddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks)
        mytaskitems = mytaskfolder.Items.Restrict(myFilter)
        mytaskitems.Sort("DueDate", True)

        If mytaskitems.Count > 0 Then
            Dim myParent2 As TreeNode
            myParent2 = TreeView1.Nodes.Add("Tasks")
            myParent2.ImageIndex = 8
            Dim imax2 As Integer
            imax2 = mytaskitems.Count
            u = 1
            While u <= imax2
                myParent2.Nodes.Add(mytaskitems(u).DueDate & "-" & mytaskitems(u).Subject)
                myParent2.Nodes(u - 1).Tag = mytaskitems(u).EntryID.ToString
                myParent2.Nodes(u - 1).ImageIndex = 8
                u = u + 1
            End While
            myParent2 = Nothing
        End If

        myAppointmentsFolder = Nothing
        myappointmentitems = Nothing

        ' Opportunities are not sorted, so they appear in the order the restricted collection
        ' returns them.
        myFolder = hostfolder.Folders("Opportunities")
        myItems = myFolder.Items.Restrict(myFilter)

        If myItems.Count > 0 Then
            Dim myParent2 As TreeNode
            myParent2 = TreeView1.Nodes.Add("Opportunities")
            myParent2.ImageIndex = 2
            Dim imax2 As Integer
            imax2 = myItems.Count
            u = 1
            While u <= imax2
                myParent2.Nodes.Add(myItems(u).userproperties("Opportunity Name").value)
                myParent2.Nodes(u - 1).Tag = myItems(u).EntryID.ToString
                myParent2.Nodes(u - 1).ImageIndex = 2
                ' The cap is checked after a node is added and before u is incremented, so at most
                ' 21 nodes appear. With 30 matches, items 1 through 21 are added, and the loop
                ' exits when u = 21.
                If u > 20 Then
                    Exit While
                End If
                u = u + 1
            End While
            myParent2 = Nothing
        End If

        myFolder = Nothing
        myItems = Nothing


        myFolder = hostfolder.Folders("Customer Service")

        myItems = myFolder.Items.Restrict(myFilter)
        myItems.Sort("[Received]", True)
        If myItems.Count > 0 Then
            Dim myParent As TreeNode
            myParent = TreeView1.Nodes.Add("Customer Service")
            myParent.ImageIndex = 1
            Dim imax As Integer
            imax = myItems.Count
            u = 1
            While u <= imax
                ' The node text joins the "Inquiry Type" user property to the subject; the same
                ' 21-node cap applies as for opportunities.
                myParent.Nodes.Add(myitems(u).userproperties("Inquiry Type").value & "-" & myitems(u).subject)
                myParent.Nodes(u - 1).Tag = myitems(u).EntryID.ToString
                myParent.Nodes(u - 1).ImageIndex = 1
                If u > 20 Then
                    Exit While
                End If
                u = u + 1
            End While
            myParent = Nothing
        End If

        myFolder = Nothing
        myItems = Nothing

        ' From here on the filter always matches AccountID, even when a contact ID drove the
        ' groups above, so sticky notes and contacts belong to the account.
        If FTI = 1 Then
            myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" ci_phrasematch '" & Replace(MyCurrentAccountID, "'", "''") & "'"
        Else
            myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" = '" & Replace(MyCurrentAccountID, "'", "''") & "'"
        End If

        myFolder = hostfolder.Folders("Sticky Notes")
        myItems = myFolder.Items.Restrict(myFilter)

        If myItems.Count > 0 Then
            Dim myParent As TreeNode
            myParent = TreeView1.Nodes.Add("Sticky Notes")
            myParent.ImageIndex = 7
            Dim imax As Integer
            imax = myItems.Count
            u = 1
            While u <= imax
                myParent.Nodes.Add(myitems(u).subject)
                myParent.Nodes(u - 1).Tag = myitems(u).EntryID.ToString
                myParent.Nodes(u - 1).ImageIndex = 7
                If u > 20 Then
                    Exit While
                End If
                u = u + 1
            End While
            myParent = Nothing
        End If

        myFolder = Nothing
        myItems = Nothing

        Dim mycontactfolder As Microsoft.Office.Interop.Outlook.MAPIFolder

        ' Contacts are listed only when there is an account ID. Their child nodes use image 4,
        ' while the group node uses image 6, and no count cap applies.
        If MyCurrentAccountID <> "" Then
            mycontactfolder = hostfolder.Folders("Account Contacts")
            Dim myresultitems As Microsoft.Office.Interop.Outlook.Items
            myresultitems = mycontactfolder.Items.Restrict(myFilter)
            If myresultitems.Count > 0 Then
                Dim myParent As TreeNode
                myParent = TreeView1.Nodes.Add("Contacts")
                myParent.ImageIndex = 6
                Dim imax As Integer
                imax = myresultitems.Count
                u = 1
                While u <= imax
                    myParent.Nodes.Add(myresultitems(u).subject)
                    myParent.Nodes(u - 1).Tag = myresultitems(u).EntryID.ToString
                    myParent.Nodes(u - 1).ImageIndex = 4
                    u = u + 1
                End While
                myParent = Nothing
            End If
        End If

        myFolder = Nothing
        myItems = Nothing

        mycontact = Nothing


        ' The flag is reached only after a full pass, and it blocks every later hover from
        ' rebuilding the tree.
        mousehovered = True

    End Sub

End Class
