' Finds Outlook items for the control's links and tree nodes, then either shows them or copies
' their fields into the shared myform preview. BuildDASL builds a DASL condition on a named custom
' property and writes it into the late-bound list object's filter. The link handlers get the host
' folder from the shared FolderID and StoreID, then search it by entry ID, by a custom ID property
' or by name. Both tree handlers use the parent node's path to choose between filling myform from
' the item whose entry ID is in the node's Tag and hiding myform.
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Drawing.Printing


Partial Public Class MyUserControl
    Inherits UserControl

    Public Function BuildDASL(ByVal fieldName As Object, ByVal MyID As Object, ByVal MyCompany As Object, ByRef MyInspector As Object, ByRef MyList As Object, ByVal MyViewName As Object, ByRef myFolder As Object)
        On Error Resume Next
        On Error Resume Next

        Dim hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)


        Dim searchText As String
        Dim blnLegacy As Boolean = False
        Dim MyFilterText As String
        Dim DesktopMode As String = ""
        ' Any registry value other than "1", including a missing one, selects the Like form below.
        DesktopMode = Convert.ToString(Masterkey.GetValue("EnableDesktopSearch"))

        If DesktopMode = "1" Then
            blnLegacy = True
        End If

        If blnLegacy = True Then
            ' Apostrophes are doubled so an ID such as O'Neil stays inside its quoted literal as
            ' O''Neil. This legacy form needs both the named field and Account Name to
            ' phrase-match.
            searchText = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & fieldName & """ ci_phrasematch '" & Replace(CStr(MyID), "'", "''") & "'" & " AND ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name"" ci_phrasematch '" & Replace(CStr(MyCompany), "'", "''") & "'"
        Else
            ' No % wildcards are added around MyID, so the Like test matches only as far as MyID's
            ' own wildcards allow.
            searchText = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & fieldName & """ Like '" & Replace(CStr(MyID), "'", "''") & "'"
        End If
        MyList.filter = ""
        MyList.filterappend = ""
        MyList.Folder = myFolder
        MyList.View = MyViewName

        ' The filter is read after Folder and View are assigned. If it is not empty, searchText is
        ' ANDed onto it and goes to filterappend; otherwise searchText becomes the filter.
        MyFilterText = MyList.filter
        If MyFilterText <> "" Then
            searchText = searchText & " AND " & MyFilterText
            MyList.filterappend = searchText
        Else
            MyList.filter = searchText
        End If

        ' The returned condition has no "@SQL=" prefix.
        BuildDASL = searchText
    End Function
    
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        With Me
            Dim MyContact As ContactItem

            Dim SearchText As String

            ' With Resume Next, a failed lookup leaves MyContact as Nothing, so control falls
            ' through to the next search.
            On Error Resume Next
            hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
            Dim myFolder As Microsoft.Office.Interop.Outlook.Folder

            myFolder = hostfolder.Folders("Account Contacts")

            MyContact = Nothing
            SearchText = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" = '" & mycurrentitemid & "'"

            ' The first attempt treats mycurrentitemid as an entry ID in the current store.
            MyContact = Globals.ThisAddIn.Application.Session.GetItemFromID(mycurrentitemid, StoreID)
            If TypeName(MyContact) = "Nothing" Then
                SearchText = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & Replace(MyCurrentContactID, "'", "''") & "'"
                MyContact = myFolder.Items.Find(SearchText)
            End If
            If TypeName(MyContact) = "Nothing" Then
                ' The last attempt matches any contact whose cn contains the link text, since % is
                ' on both sides.
                MyContact = myFolder.Items.Find("@SQL=""urn:schemas:contacts:cn"" like '%" & Replace(LinkLabel1.Text, "'", "''") & "%'")
            End If

            If TypeName(MyContact) = "Nothing" Then
                ' A new contact is created only after all three lookups have come back empty.
                CreateNewContact()
            Else
                MyContact.Display()
            End If
            
        End With
    End Sub

    

    Private Sub TreeView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.Click
        Try
            ' If the click hits no node, or hits a top-level node, ht.Node or its Parent is
            ' Nothing. The resulting exception is swallowed by the empty Catch.
            Dim ht As TreeViewHitTestInfo = TreeView1.HitTest(TreeView1.PointToClient(Cursor.Position))
            ' A top-level node's FullPath is its own text, so only children of nodes named exactly
            ' like these cases are handled.
            Select Case ht.Node.Parent.FullPath
                Case "Notes"

                    Dim NODEItem As PostItem = Globals.ThisAddIn.Application.Session.GetItemFromID(ht.Node.Tag, StoreID)
                    ' Unlike AfterSelect, a click on a Notes child refreshes only the activity
                    ' date.
                    myform.ActivityDate.Text = NODEItem.UserProperties("Activity Date").Value

                    myform.Refresh()
                    myform.Show()
                    ' The item is discarded only when it is not already open, so an inspector the
                    ' user has open keeps its state.
                    If Not ItemIsOpen(NODEItem) Then NODEItem.Close(OlInspectorClose.olDiscard)
                    NODEItem = Nothing

                Case "Opportunities"
                    myform.Hide()


                Case "Customer Service"
                    Dim NODEItem As PostItem = Globals.ThisAddIn.Application.Session.GetItemFromID(ht.Node.Tag, StoreID)

                    myform.ActivityDate.Text = NODEItem.ReceivedTime
                    myform.NoteType.Text = NODEItem.UserProperties("Inquiry Type").Value
                    myform.NoteSubject.Text = NODEItem.Subject
                    myform.WebBrowser1.DocumentText = NODEItem.HTMLBody

                    myform.Refresh()
                    myform.Show()
                    If Not ItemIsOpen(NODEItem) Then NODEItem.Close(OlInspectorClose.olDiscard)
                    NODEItem = Nothing

                Case "Sticky Notes"
                    myform.Hide()

            End Select
            ht = Nothing
        Catch
        End Try
  
    End Sub
  
    Private Sub LinkLabel3_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked

        hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        Dim AccountContactSearch As String = ""

        AccountContactSearch = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" = '" & Replace(MyCurrentAccountID, "'", "''") & "'"


        ' Find returns the first matching post or Nothing, and Display runs only on a match.
        Dim MyAccount As PostItem = hostfolder.Items.Find(AccountContactSearch)
        If MyAccount IsNot Nothing Then MyAccount.Display()


    End Sub

   
   
    Private Sub CheckContact(ByVal CheckItem As String, ByVal CheckContact As ContactItem)
        Dim myArray() As String
        Dim X As Integer

        ' Markers are tried in order: Regard, then Thank, then From:, and finally the text's tail.
        ' Each branch yields an excerpt of at most 256 characters.
        X = InStr(CheckItem, "Regard")
        If X > 0 Then
            ' The excerpt starts 100 characters past the marker. A marker at 50 gives positions
            ' 150 to 405.
            CheckItem = Mid$(CheckItem, X + 100, 256)
        Else
            X = InStr(CheckItem, "Thank")
            If X > 0 Then
                CheckItem = Mid$(CheckItem, X + 100, 256)
            Else
                X = InStr(CheckItem, "From:")
                If X > 0 Then
                    ' The excerpt ends just before From:. With From: at 300 it starts at 44 and
                    ' covers 44 to 299; with From: at 100 the start is clamped to 1.
                    CheckItem = Mid$(CheckItem, Math.Max(1, X - 256), 256)
                Else
                    ' This takes the last 256 characters: a 1000-character text starts at 745.
                    CheckItem = Mid$(CheckItem, Math.Max(1, Len(CheckItem) - 255), 256)
                End If
            End If

        End If

        myArray = Split(CheckItem, vbNewLine)

        ' The whole excerpt becomes the business address, but only when it contains a comma.
        If InStr(CheckItem, ",") > 0 Then

            CheckContact.BusinessAddress = CheckItem

        End If

    End Sub

    ''' <summary>
    ''' AfterSelect also fires on keyboard selection and reads SelectedNode instead of hit-testing
    ''' the cursor.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Try
        ' Select Case

        Select Case TreeView1.SelectedNode.Parent.FullPath
            Case "Notes"

                Dim NODEItem As PostItem = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                
                myform.ActivityDate.Text = NODEItem.UserProperties("Activity Date").Value
                myform.NoteType.Text = NODEItem.UserProperties("Type").Value
                myform.NoteSubject.Text = NODEItem.Subject
                myform.WebBrowser1.DocumentText = NODEItem.HTMLBody
                ' The left-only anchor is set again on every selection, before the form is
                ' refreshed and shown.
                myform.Anchor = AnchorStyles.Left

                myform.Refresh()
                myform.Show()
                If Not ItemIsOpen(NODEItem) Then NODEItem.Close(OlInspectorClose.olDiscard)
                NODEItem = Nothing

            Case "Opportunities"
                myform.Hide()

            Case "Customer Service"
                Dim NODEItem As PostItem = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)

                myform.ActivityDate.Text = NODEItem.ReceivedTime
                myform.NoteType.Text = NODEItem.UserProperties("Inquiry Type").Value
                myform.NoteSubject.Text = NODEItem.Subject
                myform.WebBrowser1.DocumentText = NODEItem.HTMLBody
                myform.Anchor = AnchorStyles.Left

                myform.Refresh()
                myform.Show()
                If Not ItemIsOpen(NODEItem) Then NODEItem.Close(OlInspectorClose.olDiscard)
                NODEItem = Nothing

            Case "Sticky Notes"
                myform.Hide()

        End Select
        Catch
        End Try

    End Sub

End Class
