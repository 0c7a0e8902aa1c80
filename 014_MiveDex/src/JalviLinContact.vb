' Adds a panel beneath Outlook contact forms that lists the contact's notes and lets the user
' preview, open or create them. The notes live in a "Notes" subfolder of a folder found through
' folder and store IDs read from the registry, and are matched to the contact by a ContactID user
' property. Hovering the tree rebuilds it from a query; hovering or clicking a note fills one
' shared ViewItem window, and double-clicking opens the note itself. The nested factory builds
' instances and decides, through its initializing event, whether the region shows for an item.
Imports Microsoft.Office.Tools.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class JalviLinContact

    ''' <summary>
    ''' One preview window is reused by the hover and click handlers; each call hides it, refills it
    ''' and shows it again, and leaving the tree hides it.
    ''' </summary>
    Private myform As New ViewItem

    ''' <summary>
    ''' Per-user registry key, created if absent; both IDs below are read from it once, when the
    ''' region instance is built.
    ''' </summary>
    Private Masterkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\JalviLin")
    Private FolderID As String = Convert.ToString(Masterkey.GetValue("AccountProfileFolderID"))
    ''' <summary>
    ''' StoreID is passed alongside every folder and item lookup in this class, so a wrong value
    ''' breaks loading, previewing and creating notes alike.
    ''' </summary>
    Private StoreID As String = Convert.ToString(Masterkey.GetValue("JalviLinStoreID"))

    Public Sub New(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion)
        MyBase.New(Globals.Factory, formRegion)
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shared so the factory can fill its manifest in its constructor before any region instance
    ''' exists.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Sub InitializeManifest(ByVal manifest As Global.Microsoft.Office.Tools.Outlook.FormRegionManifest, ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory)
        manifest.FormRegionName = "JalviLinContact"
        manifest.FormRegionType = Microsoft.Office.Tools.Outlook.FormRegionType.Adjoining
    End Sub

    Private Sub JalviLinContact_FormRegionShowing(sender As System.Object, e As System.EventArgs) Handles Me.FormRegionShowing
    End Sub

    Private Sub JalviLinContact_FormRegionClosed(sender As System.Object, e As System.EventArgs) Handles Me.FormRegionClosed
    End Sub

    Private Sub AccountContact_FormRegionShowing(sender As System.Object, e As System.EventArgs) Handles Me.FormRegionShowing
    End Sub

    Private Sub AccountContact_FormRegionClosed(sender As System.Object, e As System.EventArgs) Handles Me.FormRegionClosed
    End Sub

    Private Sub TreeView1_NodeMouseHover(sender As Object, e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles TreeView1.NodeMouseHover
        On Error Resume Next
        Dim HitTest As TreeViewHitTestInfo = TreeView1.HitTest(TreeView1.PointToClient(Cursor.Position))
        ' Only children of the root "Notes" node match, since the root node itself has no parent.
        Select Case HitTest.Node.Parent.FullPath
            Case "Notes"
                Dim myentry As Outlook.PostItem

                myform.Hide()

                ' The screen under the mouse is where the preview is centred below.
                Dim screen1 As Screen = Screen.FromPoint(Control.MousePosition)
                myform.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

                If Screen.AllScreens.Count > 1 Then
                End If

                Dim screen1_width As Double = screen1.WorkingArea.Width
                Dim outlookwidth As Double = Globals.JalviLin_AddIn.Application.ActiveExplorer.Width
                Dim outlookleft As Double = Globals.JalviLin_AddIn.Application.ActiveExplorer.Left
                ' A left edge past the primary screen's width is made relative to the next screen;
                ' for example a primary width of 1920 and a left of 2000 gives 80.
                If outlookleft > Screen.PrimaryScreen.Bounds.Width Then
                    outlookleft = outlookleft - Screen.PrimaryScreen.Bounds.Width
                End If
                ' screen1_width - (screen1_width - outlookleft) reduces to outlookleft itself.
                Dim screenoutlookleft As Double = screen1_width - (screen1_width - outlookleft)
                ' checkright is a point 292 pixels in from the explorer's right edge.
                Dim checkright As Double = screenoutlookleft + outlookwidth - 292
                ' formleft is the preview's position from its last showing, read before the
                ' centring below moves it.
                Dim formleft As Double = myform.Left
                Dim controlScreen As Screen = Screen.FromControl(Me)


                myform.StartPosition = System.Windows.Forms.FormStartPosition.Manual

                myform.Left = screen1.Bounds.Left + (screen1.Bounds.Width / 2) - (myform.Width / 2)
                myform.Top = screen1.Bounds.Top + (screen1.Bounds.Height / 2) - (myform.Height / 2)

                If formleft > Screen.PrimaryScreen.Bounds.Width Then
                    formleft = formleft - Screen.PrimaryScreen.Bounds.Width
                End If

                ' With checkright 988 (left 80, width 1200), an old left of 800 and a form width
                ' of 400, 988 falls in 800..1200 and is at least half of a 1920 screen, so the
                ' form moves right by 640.
                If checkright >= formleft And checkright <= formleft + myform.Width Then
                    If checkright < screen1_width / 2 Then
                        myform.Left = myform.Left - (screen1_width / 3)
                    Else
                        myform.Left = myform.Left + (screen1_width / 3)
                    End If
                End If

                ' The node's Tag holds the note's EntryID, stored when the tree is built in
                ' TreeView1_MouseHover.
                myentry = CType(Globals.JalviLin_AddIn.Application.Session.GetItemFromID(HitTest.Node.Tag, StoreID), Outlook.PostItem)

                ' The hover preview shows the item's received time, whereas the click handler
                ' shows its "Activity Date" property.
                myform.ActivityDate.Text = myentry.ReceivedTime
                myform.NoteType.Text = myentry.UserProperties("Type").Value
                myform.NoteSubject.Text = myentry.Subject
                myform.WebBrowser1.DocumentText = myentry.HTMLBody
                myform.Refresh()
                myform.Show()
                ' The item is discarded only when no inspector shows it, so a note the user
                ' already has open stays open with its edits.
                If Not ItemIsOpen(myentry) Then myentry.Close(Outlook.OlInspectorClose.olDiscard)
                myentry = Nothing
            Case Else
        End Select
    End Sub

    Private Sub TreeView1_MouseLeave(sender As Object, e As System.EventArgs) Handles TreeView1.MouseLeave
        myform.Hide()
    End Sub

    Private Sub TreeView1_NodeMouseClick(sender As Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles TreeView1.NodeMouseClick
        On Error Resume Next
        Dim HitTest As TreeViewHitTestInfo = TreeView1.HitTest(TreeView1.PointToClient(Cursor.Position))

        Select Case HitTest.Node.Parent.FullPath
            Case "Notes"
                ' Same fill-and-show steps as the hover handler, but without repositioning the
                ' window.
                myform.Hide()
                Dim myentry As Outlook.PostItem

                myentry = CType(Globals.JalviLin_AddIn.Application.Session.GetItemFromID(HitTest.Node.Tag, StoreID), Outlook.PostItem)

                myform.ActivityDate.Text = myentry.UserProperties("Activity Date").Value
                myform.NoteType.Text = myentry.UserProperties("Type").Value
                myform.NoteSubject.Text = myentry.Subject
                myform.WebBrowser1.DocumentText = myentry.HTMLBody
                myform.Anchor = AnchorStyles.Left
                myform.Refresh()
                myform.Show()
                If Not ItemIsOpen(myentry) Then myentry.Close(Outlook.OlInspectorClose.olDiscard)
                myentry = Nothing
            Case Else
        End Select
    End Sub

    Private Sub TreeView1_DoubleClick(sender As Object, e As System.EventArgs) Handles TreeView1.DoubleClick
        ' The selected node must have a parent; only children of "Notes" open an item.
        Dim nodename = TreeView1.SelectedNode.Parent.FullPath

        myform.Hide()
        Select Case nodename
            Case "Notes"
                Dim myentry As Outlook.PostItem

                myentry = CType(Globals.JalviLin_AddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID), Outlook.PostItem)
                ' Opens the note in its own inspector; ItemIsOpen then reports it as open, so
                ' later previews of it skip the discard.
                myentry.Display()
                myentry = Nothing

            Case Else
        End Select
    End Sub

    Private Sub TreeView1_MouseHover(sender As Object, e As System.EventArgs) Handles TreeView1.MouseHover
        On Error Resume Next
        Dim myfolder As Outlook.Folder
        Dim mynotesfolder As Outlook.MAPIFolder
        Dim notesItems As Outlook.Items

        ' The tree is emptied and rebuilt on every hover, so notes added since the last hover
        ' appear.
        TreeView1.Nodes.Clear()
        TreeView1.DataBindings.Clear()

        myfolder = CType(Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(FolderID, StoreID), Outlook.Folder)
        Dim imagelist As ImageList = New ImageList
        ' The single image here is index 0, which every node below uses.
        imagelist.Images.Add(Image.FromFile("C:\Program Files (x86)\JalviLin\JalviLin SidePanel\Images\Note.png"))
        TreeView1.ImageList = imagelist

        Dim mycontact As Outlook.ContactItem
        mycontact = Me.OutlookItem
        Dim ContactID As String = mycontact.UserProperties("ContactID").Value

        ' A contact without a ContactID leaves the tree empty, as it was cleared above.
        If ContactID = "" Then Exit Sub

        ' Restrict filter on the ContactID named property; single quotes are doubled so a value
        ' such as a'b becomes 'a''b' inside the quoted literal.
        Dim contactIDFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/string/" & _
       "{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & ContactID.Replace("'", "''") & "'"

        mynotesfolder = myfolder.Folders("Notes")
        notesItems = mynotesfolder.Items.Restrict(contactIDFilter)

        Dim fields(0) As Object

        ' Late-bound COM object: it is given the restricted items, runs the query below over them
        ' and reports RowCount.
        Dim mysql As Object = CreateObject("JalviLinOMG.MAPITable")
        mysql.Item = notesItems

        ' Column order sets the field indexes used below: 0 LastModificationTime, 1 EntryID, 2
        ' Subject, 3 Type; newest notes come first.
        Dim recordset As ADODB.Recordset = mysql.ExecSQL("SELECT LastModificationTime, EntryID, Subject, ""http://schemas.microsoft.com/mapi/string/" & _
          "{00020329-0000-0000-C000-000000000046}/Type"" from Folder order by LastModificationTime desc")

        Dim x = 0

        ' With no rows, no "Notes" root node is added.
        If Not mysql.RowCount() > 0 Then
        Else
            Dim notesnode As TreeNode = TreeView1.Nodes.Add("Notes")
            notesnode.ImageIndex = 0
            recordset.MoveFirst()
            For x = 1 To mysql.RowCount()
                ' Each label reads "date - type-subject", using the short date form of the last
                ' modification time.
                notesnode.Nodes.Add(recordset.Fields(0).Value.ToShortDateString & " - " & recordset.Fields(3).Value & "-" & recordset.Fields(2).Value)
                ' The loop counts from 1 while node indexes start at 0, hence x - 1; the EntryID
                ' Tag is what the hover, click and double-click handlers look up.
                notesnode.Nodes(x - 1).Tag = recordset.Fields(1).Value.ToString
                notesnode.Nodes(x - 1).ImageIndex = 0
                recordset.MoveNext()
            Next
            notesnode = Nothing
        End If

        mynotesfolder = Nothing
        notesItems = Nothing
        mysql = Nothing

    End Sub

    Private Sub JalviLinContact_AutoSizeChanged(sender As System.Object, e As System.EventArgs) Handles Me.AutoSizeChanged
    End Sub

    Private Sub JalviLinContact_ClientSizeChanged(sender As System.Object, e As System.EventArgs) Handles Me.ClientSizeChanged
        On Error Resume Next
        Dim myinspector As Outlook.Inspector

        myinspector = Globals.JalviLin_AddIn.Application.ActiveInspector
        ' The region takes the inspector's height minus 790; an inspector 1000 high gives 210,
        ' while 790 or less leaves the height unchanged.
        If (myinspector.Height - 790) > 0 Then
            Me.Height = myinspector.Height - 790
            ' Reflow makes Outlook lay out the form again with the new height.
            Me.OutlookFormRegion.Reflow()
        End If
        myinspector = Nothing

    End Sub

    Private Sub JalviLinContact_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub JalviLinContact_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
    End Sub


    Private Sub JalviLinContact_GotFocus(sender As System.Object, e As System.EventArgs) Handles Me.GotFocus
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        On Error Resume Next

        Dim mytype As String = ""
        Dim mycheckbox
        Dim myentry As Outlook.PostItem = Nothing
        Dim subject As String = ""

        Dim mycontact As Outlook.ContactItem
        Dim myfolder As Outlook.Folder

        mycontact = Me.OutlookItem
        ' The new note goes in the same Notes subfolder the tree reads, so it appears on the next
        ' rebuild.
        myfolder = CType(Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(FolderID, StoreID), Outlook.Folder)
        ' Items.Add with this message class creates an unsaved post item.
        myentry = CType(myfolder.Folders("Notes").Items.Add("IPM.Post.Note"), Outlook.PostItem)


        ' Copying AccountID and ContactID is what later lets the ContactID filter in
        ' TreeView1_MouseHover find this note.
        myentry.UserProperties("AccountID").Value = mycontact.UserProperties("AccountID").Value
        myentry.UserProperties("ContactID").Value = mycontact.UserProperties("ContactID").Value
        myentry.UserProperties("Account Name").Value = mycontact.CompanyName
        myentry.UserProperties("Contact Name").Value = mycontact.FullName
        myentry.UserProperties("Account Manager").Value = mycontact.UserProperties("Account Manager").Value
        myentry.UserProperties("Team").Value = mycontact.UserProperties("Team").Value
        myentry.UserProperties("Alignment").Value = mycontact.UserProperties("Alignment").Value
        ' Sets the activity date that the click preview shows.
        myentry.UserProperties("Activity Date").Value = Now()
        ' The note is shown for editing, not saved, so it is stored only if the user saves it.
        myentry.Display()
        myentry = Nothing
    End Sub

    'Form region factory
    <Microsoft.Office.Tools.Outlook.FormRegionMessageClassAttribute("IPM.Contact"),
     Microsoft.Office.Tools.Outlook.FormRegionNameAttribute("JalviLin Ribbon.JalviLinContact")>
    Public Class JalviLinContactFactory
        Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory

        Public Event FormRegionInitializing As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventHandler Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.FormRegionInitializing

        Private _Manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            ' The manifest is built once per factory and filled by the shared InitializeManifest.
            Me._Manifest = Globals.Factory.CreateFormRegionManifest()
            JalviLinContact.InitializeManifest(Me._Manifest, Globals.Factory)
        End Sub

        'Occurs before the form region is initialized
        'To prevent the CreateFormRegion method from being called:
        '- Set e.Cancel to true
        Private Sub JalviLinContactFactory_FormRegionInitializing(ByVal sender As System.Object,
                                                                      ByVal e As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs) Handles Me.FormRegionInitializing
            ' This handler runs on every IsDisplayedForItem call, so unless another subscriber
            ' clears Cancel afterwards, the region is reported as not shown for any contact.
            e.Cancel = True 'disable
        End Sub

#Region "Form Region Factory "

        Public ReadOnly Property Manifest() As Microsoft.Office.Tools.Outlook.FormRegionManifest Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Manifest
            Get
                Return Me._Manifest
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function CreateFormRegion(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion) As Microsoft.Office.Tools.Outlook.IFormRegion Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.CreateFormRegion
            Dim form As New JalviLinContact(formRegion)
            ' Links the new instance back to the factory that created it.
            form.Factory = Me
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function GetFormRegionStorage(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Byte() Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.GetFormRegionStorage
            ' Kind reports WindowsForms, and this method throws rather than supplying layout
            ' bytes.
            Throw New System.NotSupportedException
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function IsDisplayedForItem(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Boolean Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.IsDisplayedForItem
            ' The arguments start uncancelled; the region is displayed only if no handler of
            ' FormRegionInitializing sets Cancel.
            Dim cancelArgs As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs = Globals.Factory.CreateFormRegionInitializingEventArgs(outlookItem, formRegionMode, formRegionSize, False)
            cancelArgs.Cancel = False
            RaiseEvent FormRegionInitializing(Me, cancelArgs)
            Return Not cancelArgs.Cancel
        End Function

        Public ReadOnly Property Kind() As Microsoft.Office.Tools.Outlook.FormRegionKindConstants Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Kind
            Get
                Return Microsoft.Office.Tools.Outlook.FormRegionKindConstants.WindowsForms
            End Get
        End Property

#End Region

    End Class

    ' True when an inspector shows the item: it is then the item the user has open, and closing
    ' it would shut that editor and drop its edits.
    Private Function ItemIsOpen(item As Object) As Boolean
        For Each openInspector As Object In Globals.JalviLin_AddIn.Application.Inspectors
            ' Matching on EntryID finds the same stored item even when the inspector holds a
            ' different item object.
            If openInspector.CurrentItem.EntryID = item.EntryID Then Return True
        Next
        Return False
    End Function

End Class
