' Shows an Outlook item preview in a shared form (myform) when the pointer rests on or clicks a
' child node of the tree's "Notes" or "Customer Service" category, and hides the preview when the
' pointer leaves the tree. Double-clicking a node opens its Outlook item, which is looked up by
' the EntryID kept in the node's Tag. The Notes and Opportunities lookups, among others, also pass
' the shared StoreID field. The file also sets up toolbar tooltips and a routine that files the
' selected mail as a new note under the current opportunity, contact or account. That routine
' reads the shared FolderID, StoreID and MyCurrent*ID fields. Most handlers use On Error Resume
' Next, so a failing COM call is skipped and the following lines run with whatever values are
' left.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    Private Sub TreeView1_NodeMouseHover(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles TreeView1.NodeMouseHover
        Dim hover As System.Windows.Forms.TreeViewHitTestInfo
        ' On Error Resume Next makes every failing step in this handler get skipped silently. This
        ' covers an unknown ID in Tag or a missing user property; the remaining lines still run.
        On Error Resume Next

        ' The hit test uses the live cursor position rather than the event's node, so the preview
        ' follows whatever node is under the pointer right now.
        hover = TreeView1.HitTest(TreeView1.PointToClient(System.Windows.Forms.Control.MousePosition))
        ' Empty space and top-level category nodes are ignored; only items that sit under a
        ' category get a preview.
        If hover.Node Is Nothing OrElse hover.Node.Parent Is Nothing Then Exit Sub

        ' FullPath of the parent equals the category text only when that parent is a top-level
        ' node, so items nested deeper never match any case.
        Select Case hover.Node.Parent.FullPath
            Case "Notes"
                myform.Hide()
                Dim thisScreen As Screen = Screen.FromPoint(Control.MousePosition)
                myform.StartPosition = FormStartPosition.CenterScreen
                Dim screenCount As Integer = Screen.AllScreens.Count()
                Dim ScreenWidth, ExplorerWidth, ExplorerLeft, rightcoord, displacement, formleft As Double
                Dim Note As Outlook.PostItem

                ScreenWidth = thisScreen.WorkingArea.Width
                ExplorerWidth = olapp.ActiveExplorer.Width
                ExplorerLeft = olapp.ActiveExplorer.Left
                If ExplorerLeft > Screen.PrimaryScreen.Bounds.Width Then
                    ExplorerLeft = ExplorerLeft - Screen.PrimaryScreen.Bounds.Width
                End If
                ' The expression reduces to ExplorerLeft. For example, with ScreenWidth 1920 and
                ' ExplorerLeft 100 it gives 1920 - 1820 = 100.
                displacement = ScreenWidth - (ScreenWidth - ExplorerLeft)
                ' Estimates the x coordinate 292 pixels in from the explorer's right edge. For
                ' example, left 100 and width 1200 give 1008.
                rightcoord = displacement + ExplorerWidth - 292
                ' The form's position is read before it is re-centred, so the overlap test below
                ' checks its previous location, not the new centred one.
                formleft = myform.Left
                Dim frmScreen As Screen = Screen.FromControl(Me)

                myform.StartPosition = FormStartPosition.Manual

                ' Centres the form on the monitor under the cursor using full bounds. On a
                ' 1920-wide screen starting at 0, a 400-wide form gets Left = 960 - 200 = 760.
                myform.Left = thisScreen.Bounds.Left + (thisScreen.Bounds.Width / 2) - (myform.Width / 2)
                myform.Top = thisScreen.Bounds.Top + (thisScreen.Bounds.Height / 2) - (myform.Height / 2)

                ' A left edge beyond the primary screen's width is shifted into that monitor's
                ' local coordinates. For example, 2000 on a 1920 primary becomes 80, which matches
                ' how ExplorerLeft was adjusted.
                If formleft > Screen.PrimaryScreen.Bounds.Width Then
                    formleft = formleft - Screen.PrimaryScreen.Bounds.Width
                End If
                ' If the estimated point falls within the form's old horizontal span, the form
                ' moves a third of the screen away. For example, 1008 lies in 760 to 1160 and is
                ' at least 960, so Left becomes 760 + 640 = 1400.
                If rightcoord >= formleft And rightcoord <= formleft + myform.Width Then
                    If rightcoord < (ScreenWidth / 2) Then
                        myform.Left = myform.Left - (ScreenWidth / 3)
                    Else
                        myform.Left = myform.Left + (ScreenWidth / 3)
                    End If
                End If
                ' The node's Tag holds the item's EntryID, and it is resolved in the store named
                ' by the shared StoreID field.
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(hover.Node.Tag, StoreID)

                ' Hover, click and location change all show the note's "Activity Date" user
                ' property.
                myform.ActivityDate.Text = Note.UserProperties("Activity Date").Value
                ' If the note lacks the "Type" user property, this step fails and is skipped, so
                ' the label keeps its earlier text.
                myform.NoteType.Text = Note.UserProperties("Type").Value
                myform.NoteSubject.Text = Note.Subject
                myform.WebBrowser1.DocumentText = Note.HTMLBody
                myform.Refresh()
                myform.Show()
                ' Closing with olDiscard drops any unsaved changes held in the loaded item.
                If Not ItemIsOpen(Note) Then Note.Close(Outlook.OlInspectorClose.olDiscard)
                Note = Nothing

            ' This case shows the shared myitem field, not the item behind the hovered node, and
            ' clears that field once it is shown.
            Case "Customer Service"
                myform.Hide()
                Dim thisScreen As Screen = Screen.FromPoint(Control.MousePosition)
                Dim ScreenWidth, ExplorerWidth, ExplorerLeft, rightcoord, displacement, formleft As Double
                ScreenWidth = thisScreen.WorkingArea.Width
                ExplorerWidth = olapp.ActiveExplorer.Width
                ExplorerLeft = olapp.ActiveExplorer.Left
                If ExplorerLeft > Screen.PrimaryScreen.Bounds.Width Then
                    ExplorerLeft = ExplorerLeft - Screen.PrimaryScreen.Bounds.Width
                End If
                displacement = ScreenWidth - (ScreenWidth - ExplorerLeft)
                rightcoord = displacement + ExplorerWidth - 292
                formleft = myform.Left
                ' A maximized explorer only gets the form centred,
                ' with no overlap shift and no switch to Manual start position.
                If olapp.ActiveExplorer.WindowState = Outlook.OlWindowState.olMaximized Then
                    myform.Left = thisScreen.Bounds.Left + (thisScreen.Bounds.Width / 2) - (myform.Width / 2)
                    myform.Top = thisScreen.Bounds.Top + (thisScreen.Bounds.Height / 2) - (myform.Height / 2)
                Else
                    myform.StartPosition = FormStartPosition.Manual
                    myform.Left = thisScreen.Bounds.Left + (thisScreen.Bounds.Width / 2) - (myform.Width / 2)
                    myform.Top = thisScreen.Bounds.Top + (thisScreen.Bounds.Height / 2) - (myform.Height / 2)
                    If formleft > Screen.PrimaryScreen.Bounds.Width Then
                        formleft = formleft - Screen.PrimaryScreen.Bounds.Width
                    End If
                    If rightcoord >= formleft And rightcoord <= formleft + myform.Width Then
                        If rightcoord < (ScreenWidth / 2) Then
                            myform.Left = myform.Left - (ScreenWidth / 3)
                        Else
                            myform.Left = myform.Left + (ScreenWidth / 3)
                        End If
                    End If
                End If

                ' For customer service items, the received time stands in for the activity date,
                ' and "Inquiry Type" stands in for the note type.
                myform.ActivityDate.Text = myitem.ReceivedTime
                myform.NoteType.Text = myitem.UserProperties("Inquiry Type").Value
                myform.NoteSubject.Text = myitem.Subject
                myform.WebBrowser1.DocumentText = myitem.HTMLBody
                myform.Refresh()
                ' Showing with Me as owner ties the preview to this control's window, unlike the
                ' Notes case, which shows it without an owner.
                myform.Show(Me)
                If Not ItemIsOpen(myitem) Then myitem.Close(Outlook.OlInspectorClose.olDiscard)
                myitem = Nothing
        End Select
    End Sub

    Private Sub TreeView1_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.Move

    End Sub

    Private Sub TreeView1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.MouseLeave
        ' The preview lives only while the pointer is over the tree, so leaving the tree always
        ' hides it.
        myform.Hide()
    End Sub

    ''' <summary>
    ''' A click loads the same note fields as a hover, but it does not reposition the form; the form
    ''' stays where it was last placed.
    ''' </summary>
    Private Sub TreeView1_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        Dim hover As System.Windows.Forms.TreeViewHitTestInfo
        On Error Resume Next

        hover = TreeView1.HitTest(TreeView1.PointToClient(System.Windows.Forms.Control.MousePosition))
        If hover.Node Is Nothing OrElse hover.Node.Parent Is Nothing Then Exit Sub

        Select Case hover.Node.Parent.FullPath
            Case "Notes"
                myform.Hide()
                Dim Note As Outlook.PostItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(hover.Node.Tag, StoreID)
                myform.ActivityDate.Text = Note.UserProperties("Activity Date").Value
                myform.NoteType.Text = Note.UserProperties("Type").Value
                myform.NoteSubject.Text = Note.Subject
                myform.WebBrowser1.DocumentText = Note.HTMLBody
                myform.Anchor = AnchorStyles.Left
                myform.Refresh()
                myform.Show()
                If Not ItemIsOpen(Note) Then Note.Close(Outlook.OlInspectorClose.olDiscard)
                Note = Nothing
                CObj(Note).dispose()
        End Select
    End Sub

    Private Sub TreeView1_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.ParentChanged

    End Sub

    Private Sub TreeView1_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles TreeView1.PreviewKeyDown
        On Error Resume Next

    End Sub

    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown

    End Sub

    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp

    End Sub

    Private Sub TreeView1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TreeView1.KeyPress

    End Sub

    Private Sub TreeView1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.Leave

    End Sub

    Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown

    End Sub

    ''' <summary>
    ''' Runs the same Notes preview as a click, using whatever node is under the cursor at the
    ''' moment the tree moves.
    ''' </summary>
    Private Sub TreeView1_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.LocationChanged
        On Error Resume Next
        Dim hover As System.Windows.Forms.TreeViewHitTestInfo

        hover = TreeView1.HitTest(TreeView1.PointToClient(System.Windows.Forms.Control.MousePosition))
        If hover.Node Is Nothing OrElse hover.Node.Parent Is Nothing Then Exit Sub

        Select Case hover.Node.Parent.FullPath
            Case "Notes"
                myform.Hide()
                Dim Note As Outlook.PostItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(hover.Node.Tag, StoreID)

                myform.ActivityDate.Text = Note.UserProperties("Activity Date").Value
                myform.NoteType.Text = Note.UserProperties("Type").Value
                myform.NoteSubject.Text = Note.Subject
                myform.WebBrowser1.DocumentText = Note.HTMLBody
                myform.Refresh()
                myform.Show()
                If Not ItemIsOpen(Note) Then Note.Close(Outlook.OlInspectorClose.olDiscard)
                Note = Nothing
                CObj(Note).dispose()
        End Select
    End Sub

    Private Sub TreeView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick
        On Error Resume Next
        Dim x As String
        ' On a top-level node, Parent is Nothing, so this step fails and x stays Nothing, which
        ' matches no case; only the Hide below takes effect.
        x = TreeView1.SelectedNode.Parent.FullPath
        myform.Hide()
        Select Case x
            Case "Notes"
                Dim Note As Outlook.PostItem
                ' Each category casts the item to its own Outlook type before calling Display,
                ' which opens it in its own inspector window.
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                Note.Display()
                Note = Nothing
            Case "Opportunities"
                myform.Hide()
                Dim Note As Outlook.PostItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                Note.Display()
                Note = Nothing
            Case "Customer Service"
                myform.Hide()
                Dim Note As Outlook.PostItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                Note.Display()
                Note = Nothing
            Case "Sticky Notes"
                myform.Hide()
                Dim Note As Outlook.NoteItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                Note.Display()
                Note = Nothing
            Case "Contacts"
                myform.Hide()
                Dim Note As Outlook.ContactItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                Note.Display()
                Note = Nothing
            Case "Appointments"
                myform.Hide()
                Dim Note As Outlook.AppointmentItem
                ' The Appointments and Tasks lookups pass only the EntryID, so Outlook searches
                ' its default store rather than the store named by StoreID.
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag)
                Note.Display()
                Note = Nothing
            Case "Tasks"
                myform.Hide()
                Dim Note As Outlook.TaskItem
                Note = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag)
                Note.Display()
                Note = Nothing
        End Select
    End Sub

    Private Function getweather(ByVal strCity As String, ByVal strstate As String, ByVal strcountry As String) As String
        ' Always returns an empty string, whatever the arguments.
        getweather = ""
    End Function

    Private Sub Note_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox3.MouseHover
        ' Static keeps one ToolTip for this handler, created on the first hover and reused on
        ' later hovers.
        Static MyToolTip As New ToolTip()
        MyToolTip.Show("New Note", PictureBox3)
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim Selectid As String = ""
        Dim foundItem As Object = Nothing
        Dim NewItem As Outlook.PostItem = Nothing
        Dim SelectType As String = ""
        Dim myAccountsFolder As Outlook.MAPIFolder

        ' The shared FolderID and StoreID fields locate the accounts folder, whose subfolders hold
        ' contacts, opportunities and notes.
        myAccountsFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

        ' If the first selected item is not a mail, the assignment fails and myMail stays Nothing,
        ' so the routine exits here.
        Dim myMail As Outlook.MailItem = Globals.ThisAddIn.Application.ActiveExplorer().Selection.Item(1)
        If myMail Is Nothing Then Exit Sub

        ' Precedence is opportunity, then contact, then account. For example, an empty opportunity
        ' ID with a set contact ID searches "Account Contacts". If all three are empty, nothing is
        ' searched and no note is made.
        If MyCurrentOpptID <> "" Then
            Selectid = MyCurrentOpptID
            SelectType = "Opportunities"

        ElseIf MyCurrentContactID <> "" Then
            Selectid = MyCurrentContactID
            SelectType = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            Selectid = MyCurrentAccountID
            SelectType = "Account Profiles"
        End If

        Select Case SelectType
            Case "Account Profiles"
                ' The filter is built by placing the ID inside single quotes in an Outlook Find
                ' expression; Find returns Nothing when no item matches.
                foundItem = myAccountsFolder.Items.Find("[AccountID] = '" & Selectid & "'")
            Case "Account Contacts"
                foundItem = myAccountsFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & Selectid & "'")
            Case "Opportunities"
                foundItem = myAccountsFolder.Folders("Opportunities").Items.Find("[OppID] = '" & Selectid & "'")
        End Select
        ' TypeName returns "Nothing" for a null reference, so a note is created only when the
        ' search found an item.
        If TypeName(foundItem) <> "Nothing" Then

            ' The new post is created in the Notes subfolder with message class IPM.Post.Note, so
            ' it carries that form's user properties.
            NewItem = myAccountsFolder.Folders("Notes").Items.Add("IPM.Post.Note")

            ' All three current IDs are copied, including empty ones, so the note links to every
            ' level that is set.
            NewItem.UserProperties("AccountID").Value = MyCurrentAccountID
            NewItem.UserProperties("ContactID").Value = MyCurrentContactID
            NewItem.UserProperties("OppID").Value = MyCurrentOpptID


            ' Contacts supply the account and contact names from their built-in CompanyName and
            ' FullName fields; other item types supply them from user properties.
            If SelectType = "Account Contacts" Then
                Dim foundContact As Outlook.ContactItem = Nothing
                foundContact = TryCast(foundItem, Outlook.ContactItem)
                NewItem.UserProperties("Account Name").Value = foundContact.CompanyName
                NewItem.UserProperties("Contact Name").Value = foundContact.FullName
                foundContact = Nothing
            Else
                NewItem.UserProperties("Account Name").Value = foundItem.userproperties("Account Name").value
                NewItem.UserProperties("Contact Name").Value = foundItem.userproperties("Contact Name").value
            End If

            ' These values are read from the found item's user properties. If the item lacks one,
            ' the failing step is skipped and that field stays unset.
            NewItem.UserProperties("Opportunity Name").Value = foundItem.userproperties("Opportunity Name").value
            NewItem.UserProperties("Account Manager").Value = foundItem.userproperties("Account Manager").value
            NewItem.UserProperties("Team").Value = foundItem.userproperties("Team").value
            NewItem.UserProperties("Alignment").Value = foundItem.userproperties("Alignment").value
            NewItem.UserProperties("Activity Date").Value = Now
            NewItem.UserProperties("Type").Value = "Email (Received)"
            NewItem.Subject = myMail.Subject
            NewItem.HTMLBody = myMail.HTMLBody
            Dim Attach As Outlook.Attachments
            Attach = NewItem.Attachments
            ' olByValue embeds a copy of the selected mail in the note, alongside the copied
            ' subject and HTML body.
            Attach.Add(myMail, , Outlook.OlAttachmentType.olByValue)
            ' The note is displayed rather than saved here, so the user decides whether to keep
            ' it.
            NewItem.Display()
        End If
        ' Releasing the COM references frees Outlook's hold on the mail and the new note after the
        ' routine ends.
        Marshal.ReleaseComObject(myMail)
        Marshal.ReleaseComObject(NewItem)
        NewItem = Nothing
    End Sub

    Private Sub Opp_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Opp.MouseHover
        Static MyToolTip As New ToolTip()
        MyToolTip.Show("New Opportuntiy", Opp)
    End Sub

    Private Sub Inquiry_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Inquiry.MouseHover
        Static MyToolTip As New ToolTip()
        MyToolTip.Show("New Customer Inquiry", Inquiry)
    End Sub

    Private Sub Appt_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Appt.MouseHover
        Static MyToolTip As New ToolTip()
        MyToolTip.Show("New Meeting", Appt)
    End Sub

    Private Sub Task_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles Task.MouseHover
        Static MyToolTip As New ToolTip()
        MyToolTip.Show("New Task", Task)
    End Sub

    ''' <summary>
    ''' A field-level ToolTip serves the same purpose as the Static ones above: one instance reused
    ''' on every hover.
    ''' </summary>
    Private PictureBox8ToolTip As New ToolTip()

    Private Sub PictureBox8_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox8.MouseHover
        PictureBox8ToolTip.Show("New Contact", PictureBox8)
    End Sub

    ' True when an inspector shows the item: it is then the item the user has open, and closing
    ' it would shut that editor and drop its edits.
    Private Function ItemIsOpen(item As Object) As Boolean
        For Each openInspector As Object In Globals.ThisAddIn.Application.Inspectors
            ' Items are matched by EntryID rather than by reference, because separate COM calls
            ' can return different wrapper objects for the same item.
            If openInspector.CurrentItem.EntryID = item.EntryID Then Return True
        Next
        Return False
    End Function

End Class
