' Stand-in for Outlook's windows: Explorers/Explorer/Selection and Inspectors/Inspector. An
' explorer shows its folder's items in a plain window, an inspector one item's fields (and Save); where an
' add-in registered a form region for the item's message class (FormRegions, set by the host),
' the inspector shows it below the fields. PickFolder's dialog is a plain folder tree.
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Delegate Sub ExplorersEvents_NewExplorerEventHandler(Explorer As Explorer)
    Public Delegate Sub InspectorsEvents_NewInspectorEventHandler(Inspector As Inspector)
    Public Delegate Sub ExplorerEvents_10_SelectionChangeEventHandler()
    Public Delegate Sub ExplorerEvents_10_FolderSwitchEventHandler()
    Public Delegate Sub ExplorerEvents_10_ViewSwitchEventHandler()
    Public Delegate Sub ExplorerEvents_10_CloseEventHandler()
    Public Delegate Sub InspectorEvents_10_CloseEventHandler()
    Public Delegate Sub InspectorEvents_10_ActivateEventHandler()

    Public Class Explorers
        Implements IEnumerable
        Friend Shared ReadOnly All As New Explorers()
        Friend ReadOnly List As New List(Of ExplorerClass)
        Friend Active As ExplorerClass

        Public Event NewExplorer As ExplorersEvents_NewExplorerEventHandler

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Explorer
            Get
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Folder As Object, Optional DisplayMode As OlFolderDisplayMode = OlFolderDisplayMode.olFolderDisplayNormal) As Explorer
            Dim e = Open(CType(Folder, MAPIFolder))
            RaiseEvent NewExplorer(e)
            Return e
        End Function

        ' the explorer Outlook starts with (no NewExplorer for it)
        Friend Function Open(folder As MAPIFolder) As ExplorerClass
            Dim e As New ExplorerClass(folder)
            List.Add(e)
            Active = e
            Return e
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Interface _Explorer
        Property CurrentFolder As MAPIFolder
        ReadOnly Property Selection As Selection
        ReadOnly Property CurrentView As Object
        ReadOnly Property ActiveInlineResponse As Object
        ReadOnly Property Caption As String
        Property Width As Integer
        Property Height As Integer
        Property Left As Integer
        Property Top As Integer
        Property WindowState As OlWindowState
        Sub Activate()
        Sub Display()
        Sub Close()
        Sub SelectAllItems()
        Sub ClearSelection()
        Sub AddToSelection(Item As Object)
    End Interface

    Public Interface ExplorerEvents_10_Event
        Event SelectionChange As ExplorerEvents_10_SelectionChangeEventHandler
        Event FolderSwitch As ExplorerEvents_10_FolderSwitchEventHandler
        Event ViewSwitch As ExplorerEvents_10_ViewSwitchEventHandler
        Event Close As ExplorerEvents_10_CloseEventHandler
    End Interface

    Public Interface ExplorerEvents_Event
        Event SelectionChange As ExplorerEvents_10_SelectionChangeEventHandler
        Event FolderSwitch As ExplorerEvents_10_FolderSwitchEventHandler
        Event ViewSwitch As ExplorerEvents_10_ViewSwitchEventHandler
        Event Close As ExplorerEvents_10_CloseEventHandler
    End Interface

    <ComImport, Guid("00063003-0000-0000-C000-000000000046"), CoClass(GetType(ExplorerClass))>
    Public Interface Explorer
        Inherits _Explorer, ExplorerEvents_10_Event
    End Interface

    Public Class ExplorerClass
        Implements Explorer, ExplorerEvents_Event

        Public ReadOnly Property [Class] As OlObjectClass = OlObjectClass.olExplorer
        Private _folder As MAPIFolder
        Private ReadOnly _selected As New List(Of ItemBase)
        Private _window As Form
        Private _list As ListBox

        Friend Sub New(folder As MAPIFolder)
            _folder = folder
        End Sub

        Public Event SelectionChange As ExplorerEvents_10_SelectionChangeEventHandler Implements ExplorerEvents_10_Event.SelectionChange, ExplorerEvents_Event.SelectionChange
        Public Event FolderSwitch As ExplorerEvents_10_FolderSwitchEventHandler Implements ExplorerEvents_10_Event.FolderSwitch, ExplorerEvents_Event.FolderSwitch
        Public Event ViewSwitch As ExplorerEvents_10_ViewSwitchEventHandler Implements ExplorerEvents_10_Event.ViewSwitch, ExplorerEvents_Event.ViewSwitch
        Public Event Close As ExplorerEvents_10_CloseEventHandler Implements ExplorerEvents_10_Event.Close, ExplorerEvents_Event.Close

        Public Property CurrentFolder As MAPIFolder Implements _Explorer.CurrentFolder
            Get
                Return _folder
            End Get
            Set(value As MAPIFolder)
                _folder = value
                _selected.Clear()
                Fill()
                RaiseEvent FolderSwitch()
                RaiseEvent SelectionChange()
            End Set
        End Property

        Public ReadOnly Property Selection As Selection Implements _Explorer.Selection
            Get
                Return New Selection(_selected.ToList())
            End Get
        End Property

        Public ReadOnly Property CurrentView As Object Implements _Explorer.CurrentView
            Get
                Return _folder.CurrentView
            End Get
        End Property

        ' no mail is being answered in the reading pane
        Public ReadOnly Property ActiveInlineResponse As Object Implements _Explorer.ActiveInlineResponse
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Caption As String Implements _Explorer.Caption
            Get
                Return _folder.Name & " - Outlook"
            End Get
        End Property

        Public Property Width As Integer = 1024 Implements _Explorer.Width
        Public Property Height As Integer = 768 Implements _Explorer.Height
        Public Property Left As Integer Implements _Explorer.Left
        Public Property Top As Integer Implements _Explorer.Top
        Public Property WindowState As OlWindowState = OlWindowState.olNormalWindow Implements _Explorer.WindowState

        Public Sub Activate() Implements _Explorer.Activate
            Explorers.All.Active = Me
            _window?.Activate()
        End Sub

        Public Sub Display() Implements _Explorer.Display
            Explorers.All.Active = Me
            If _window Is Nothing Then
                _window = New Form With {.Text = Caption, .Width = Width, .Height = Height}
                _list = New ListBox With {.Dock = DockStyle.Fill, .SelectionMode = SelectionMode.MultiExtended}
                AddHandler _list.SelectedIndexChanged, Sub()
                                                           _selected.Clear()
                                                           _selected.AddRange(_list.SelectedItems.Cast(Of Row)().Select(Function(r) r.Item))
                                                           RaiseEvent SelectionChange()
                                                       End Sub
                AddHandler _window.FormClosed, Sub()
                                                   _window = Nothing
                                                   DoClose()
                                               End Sub
                _window.Controls.Add(_list)
                Fill()
            End If
            _window.Show()
        End Sub

        Private Class Row
            Friend Item As ItemBase
            Public Overrides Function ToString() As String
                Return Item.Subject
            End Function
        End Class

        Private Sub Fill()
            If _list Is Nothing Then Return
            _window.Text = Caption
            _list.Items.Clear()
            For Each it In _folder.Items.View
                _list.Items.Add(New Row With {.Item = it})
            Next
        End Sub

        Public Sub DoClose() Implements _Explorer.Close
            _window?.Close()
            Explorers.All.List.Remove(Me)
            If Explorers.All.Active Is Me Then Explorers.All.Active = Explorers.All.List.LastOrDefault()
            RaiseEvent Close()
        End Sub

        Public Sub SelectAllItems() Implements _Explorer.SelectAllItems
            _selected.Clear()
            _selected.AddRange(_folder.Items.View)
            RaiseEvent SelectionChange()
        End Sub

        Public Sub ClearSelection() Implements _Explorer.ClearSelection
            _selected.Clear()
            RaiseEvent SelectionChange()
        End Sub

        Public Sub AddToSelection(Item As Object) Implements _Explorer.AddToSelection
            _selected.Add(CType(Item, ItemBase))
            RaiseEvent SelectionChange()
        End Sub
    End Class

    Public Class Selection
        Implements IEnumerable

        Public ReadOnly Property [Class] As OlObjectClass = OlObjectClass.olSelection
        Private ReadOnly _list As List(Of ItemBase)

        Friend Sub New(list As List(Of ItemBase))
            _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        <Dynamic>
        Default Public ReadOnly Property Item(Index As Object) As <Dynamic> Object
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Inspectors
        Implements IEnumerable
        Friend Shared ReadOnly All As New Inspectors()
        Friend ReadOnly List As New List(Of InspectorClass)

        Public Event NewInspector As InspectorsEvents_NewInspectorEventHandler

        Friend ReadOnly Property Active As Inspector
            Get
                Return List.LastOrDefault(Function(i) i.Shown)
            End Get
        End Property

        Friend Sub Raise(i As Inspector)
            RaiseEvent NewInspector(i)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Inspector
            Get
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Item As Object) As Inspector
            Return InspectorClass.For(CType(Item, ItemBase))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Interface _Inspector
        ReadOnly Property CurrentItem As Object
        ReadOnly Property Caption As String
        ReadOnly Property ModifiedFormPages As Object
        Property Width As Integer
        Property Height As Integer
        Property Left As Integer
        Property Top As Integer
        Property WindowState As OlWindowState
        Sub Activate()
        Sub Display(Optional Modal As Object = Nothing)
        Sub Close(SaveMode As OlInspectorClose)
    End Interface

    Public Interface InspectorEvents_10_Event
        Event Close As InspectorEvents_10_CloseEventHandler
        Event Activate As InspectorEvents_10_ActivateEventHandler
    End Interface

    <ComImport, Guid("00063005-0000-0000-C000-000000000046"), CoClass(GetType(InspectorClass))>
    Public Interface Inspector
        Inherits _Inspector, InspectorEvents_10_Event
    End Interface

    Public Class InspectorClass
        Implements Inspector

        Public ReadOnly Property [Class] As OlObjectClass = OlObjectClass.olInspector
        Private ReadOnly _item As ItemBase
        Private _window As Form
        Friend Shown As Boolean

        ' for the host (OfficeHost): the controls of the form regions that add-ins registered for
        ' an inspector's item (by its message class), shown below the item's fields
        Friend Shared FormRegions As Func(Of Inspector, IEnumerable(Of Control))

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        ' the item's inspector (one per item), made and announced on first use
        Friend Shared Function [For](item As ItemBase) As InspectorClass
            Dim i = Inspectors.All.List.Find(Function(x) x._item Is item)
            If i Is Nothing Then
                i = New InspectorClass(item)
                Inspectors.All.List.Add(i)
                Inspectors.All.Raise(i)
            End If
            Return i
        End Function

        Friend Shared Sub Forget(item As ItemBase)
            Dim i = Inspectors.All.List.Find(Function(x) x._item Is item)
            If i IsNot Nothing Then i.DoClose(OlInspectorClose.olDiscard)
        End Sub

        Public Event Close As InspectorEvents_10_CloseEventHandler Implements InspectorEvents_10_Event.Close
        Public Event Activate As InspectorEvents_10_ActivateEventHandler Implements InspectorEvents_10_Event.Activate

        Public ReadOnly Property CurrentItem As Object Implements _Inspector.CurrentItem
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property Caption As String Implements _Inspector.Caption
            Get
                Return If(_item.Subject = "", "Untitled", _item.Subject) & " - " & _item.MessageClass
            End Get
        End Property

        ' the pages of a custom form: none (no custom forms run here)
        Public ReadOnly Property ModifiedFormPages As Object Implements _Inspector.ModifiedFormPages
            Get
                Return New Collection()
            End Get
        End Property

        Public Property Width As Integer = 800 Implements _Inspector.Width
        Public Property Height As Integer = 600 Implements _Inspector.Height
        Public Property Left As Integer Implements _Inspector.Left
        Public Property Top As Integer Implements _Inspector.Top
        Public Property WindowState As OlWindowState = OlWindowState.olNormalWindow Implements _Inspector.WindowState

        Public Sub DoActivate() Implements _Inspector.Activate
            _window?.Activate()
            RaiseEvent Activate()
        End Sub

        Public Sub Display(Optional Modal As Object = Nothing) Implements _Inspector.Display
            Show(Modal IsNot Nothing AndAlso CBool(Modal))
        End Sub

        Friend Sub Show(modal As Boolean)
            Shown = True
            If _window Is Nothing Then
                _window = New Form With {.Text = Caption, .Width = Width, .Height = Height}
                Dim fields As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
                Dim fill = Sub()
                               Dim lines = _item.Props.Where(Function(kv) kv.Key <> "Body" AndAlso kv.Key <> "HTMLBody" AndAlso kv.Key <> "RTFBody").Select(Function(kv) kv.Key & ": " & ItemBase.AsText(kv.Value)).ToList()
                               lines.AddRange(_item.UserProps.Select(Function(u) u.Name & ": " & ItemBase.AsText(u.Raw)))
                               lines.AddRange(_item.RecipientList.Select(Function(r) "Recipient: " & r.Name))
                               lines.AddRange(_item.AttachmentList.Select(Function(a) "Attachment: " & a.FileName))
                               lines.Add("")
                               lines.Add(_item.Body)
                               fields.Text = String.Join(vbCrLf, lines)
                           End Sub
                fill()
                _window.Controls.Add(fields)
                ' Outlook's Save: the changes made meanwhile (by the user's programs) go into the store
                Dim save As New Button With {.Name = "Save", .Text = "Save", .Dock = DockStyle.Top}
                AddHandler save.Click, Sub()
                                           _item.Save()
                                           fill()
                                       End Sub
                _window.Controls.Add(save)
                If FormRegions IsNot Nothing Then
                    For Each c In FormRegions(Me)
                        c.Dock = DockStyle.Bottom
                        _window.Controls.Add(c)
                    Next
                End If
                AddHandler _window.Activated, Sub()
                                                  fill()
                                                  RaiseEvent Activate()
                                              End Sub
                AddHandler _window.FormClosed, Sub()
                                                   _window = Nothing
                                                   DoClose(OlInspectorClose.olDiscard)
                                               End Sub
            End If
            If modal Then _window.ShowDialog() Else _window.Show()
        End Sub

        Public Sub DoClose(SaveMode As OlInspectorClose) Implements _Inspector.Close
            If Not Inspectors.All.List.Contains(Me) Then Return
            Inspectors.All.List.Remove(Me)
            If SaveMode = OlInspectorClose.olSave Then _item.Save()
            If _window IsNot Nothing Then
                Dim w = _window
                _window = Nothing
                w.Close()
            End If
            RaiseEvent Close()
        End Sub
    End Class

    ' Outlook's events sink of an explorer (the parts only declare variables of it)
    Public Interface ExplorerEvents
    End Interface

    ' a form region in an inspector: OfficeHost makes one per region it shows
    Public Class FormRegion
        Friend Sub New(inspector As Inspector)
            Me.Inspector = inspector
        End Sub

        Public ReadOnly Property Inspector As Inspector

        Public ReadOnly Property Item As Object
            Get
                Return Inspector.CurrentItem
            End Get
        End Property

        ' lays the region out again: the plain window does that itself
        Public Sub Reflow()
        End Sub
    End Class

    ' NameSpace.PickFolder: a plain tree of the session's folders
    Friend Class FolderPicker
        Friend Shared Function Pick(roots As Folders) As MAPIFolder
            Using f As New Form With {.Text = "Select Folder", .Width = 400, .Height = 500}
                Dim tree As New TreeView With {.Dock = DockStyle.Fill}
                Dim add As Action(Of TreeNodeCollection, MAPIFolder) = Nothing
                add = Sub(nodes, folder)
                          Dim n = nodes.Add(folder.Name)
                          n.Tag = folder
                          For Each s In folder.SubFolders : add(n.Nodes, s) : Next
                      End Sub
                For Each r As MAPIFolder In roots : add(tree.Nodes, r) : Next
                tree.ExpandAll()
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
                f.Controls.AddRange({tree, ok, cancel})
                f.AcceptButton = ok
                f.CancelButton = cancel
                ' the node picked (under Mono the tree forgets its selection when the dialog closes)
                Dim picked As TreeNode = Nothing
                AddHandler tree.AfterSelect, Sub(s, e) picked = e.Node
                If f.ShowDialog() <> DialogResult.OK OrElse picked Is Nothing Then Return Nothing
                Return CType(picked.Tag, MAPIFolder)
            End Using
        End Function
    End Class
End Namespace
