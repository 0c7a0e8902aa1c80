' Stand-in for Outlook folders (MAPIFolder/Folder), Folders, Items, views, folder fields and Table:
' folders are the CRM's tables, their items the rows.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Delegate Sub ItemsEvents_ItemAddEventHandler(Item As Object)
    Public Delegate Sub ItemsEvents_ItemChangeEventHandler(Item As Object)
    Public Delegate Sub ItemsEvents_ItemRemoveEventHandler()

    Public Class MAPIFolder
        Friend ReadOnly Store As MailStore

        Public ReadOnly Property [Class] As OlObjectClass = OlObjectClass.olFolder

        Friend ParentFolder As Folder
        Friend ReadOnly SubFolders As New List(Of Folder)
        Friend ReadOnly ItemList As New List(Of ItemBase)
        Friend ReadOnly UserFields As New List(Of UserDefinedProperty)
        Friend DefaultKind As Integer
        Friend FolderDescription As String = ""
        ' the event source of every Items object of this folder
        Friend OnItemAdd As ItemsEvents_ItemAddEventHandler
        Friend OnItemChange As ItemsEvents_ItemChangeEventHandler
        Friend OnItemRemove As ItemsEvents_ItemRemoveEventHandler
        Private _view As View

        Friend Sub New(store As MailStore, parent As Folder, name As String, messageClass As String, kind As Integer, id As String)
            Me.Store = store
            ParentFolder = parent
            Me.Name = name
            DefaultMessageClassName = messageClass
            DefaultKind = kind
            EntryID = id
        End Sub

        ' Outlook raises item events from its message loop: an event raised while an item event
        ' handler of this process runs (a handler saving, copying or moving an item) waits until
        ' that handler returns; waiting events are raised in the order they were raised, those of
        ' an item that has left the folder meanwhile not at all
        Private Shared ReadOnly _pending As New Queue(Of Action)
        Private Shared _raising As Boolean

        Friend Sub Raise(kind As String, item As ItemBase)
            _pending.Enqueue(Sub()
                                 If kind <> "remove" AndAlso Not ItemList.Contains(item) Then Return
                                 Try
                                     Select Case kind
                                         Case "add" : OnItemAdd?.Invoke(item)
                                         Case "change" : OnItemChange?.Invoke(item)
                                         Case Else : OnItemRemove?.Invoke()
                                     End Select
                                 Catch ex As Exception
                                     ' Outlook does not pass an add-in's handler errors back to the code that saved
                                     Console.Error.WriteLine("Outlook: " & kind & " handler failed: " & ex.Message)
                                 End Try
                             End Sub)
            If _raising Then Return
            _raising = True
            Try
                While _pending.Count > 0
                    _pending.Dequeue()()
                End While
            Finally
                _raising = False
            End Try
        End Sub

        Public Property Name As String
        Public ReadOnly Property EntryID As String
        Friend Property DefaultMessageClassName As String

        Public ReadOnly Property Application As Application
            Get
                Return ApplicationClass.Current
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return Application.Session
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return Store.StoreID
            End Get
        End Property

        Public Property Description As String
            Get
                Return FolderDescription
            End Get
            Set(value As String)
                Store.Commit(Sub() FolderDescription = If(value, ""))
            End Set
        End Property

        <Dynamic>
        Public ReadOnly Property Parent As <Dynamic> Object
            Get
                If ParentFolder Is Nothing Then Return Session
                Return ParentFolder
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Store.Sync()
                Return New Folders(Me)
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Store.Sync()
                Return New Items(Me, Nothing)
            End Get
        End Property

        Public ReadOnly Property FolderPath As String
            Get
                Return If(ParentFolder Is Nothing, "\\" & Name, ParentFolder.FolderPath & "\" & Name)
            End Get
        End Property

        Public ReadOnly Property FullFolderPath As String
            Get
                Return FolderPath
            End Get
        End Property

        Public ReadOnly Property DefaultMessageClass As String
            Get
                Return If(DefaultMessageClassName = "IPF.Journal", "IPM.Activity", "IPM" & DefaultMessageClassName.Substring(3))
            End Get
        End Property

        Public ReadOnly Property DefaultItemType As OlItemType
            Get
                Return CType(ItemBase.KindOf(DefaultMessageClass), OlItemType)
            End Get
        End Property

        Public ReadOnly Property UserDefinedProperties As UserDefinedProperties
            Get
                Return New UserDefinedProperties(Me)
            End Get
        End Property

        Public ReadOnly Property CurrentView As View
            Get
                If _view Is Nothing Then _view = New View(Me)
                Return _view
            End Get
        End Property

        Public ReadOnly Property Views As Views
            Get
                Return New Views(CurrentView)
            End Get
        End Property

        Public Function GetTable(Optional Filter As Object = Nothing, Optional TableContents As Object = Nothing) As Table
            Dim it = Items
            If Filter IsNot Nothing AndAlso CStr(Filter) <> "" Then it = it.Restrict(CStr(Filter))
            Return New Table(it)
        End Function

        ' moves to Deleted Items; there (or for a root) it is removed
        Public Sub Delete()
            Dim bin = Store.DefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            Store.Commit(Sub()
                             ParentFolder.SubFolders.Remove(CType(Me, Folder))
                             If bin IsNot Nothing AndAlso Not IsWithin(bin) Then
                                 bin.SubFolders.Add(CType(Me, Folder))
                                 ParentFolder = bin
                             End If
                         End Sub)
        End Sub

        Private Function IsWithin(f As MAPIFolder) As Boolean
            Dim p As MAPIFolder = Me
            While p IsNot Nothing
                If p Is f Then Return True
                p = p.ParentFolder
            End While
            Return False
        End Function
    End Class

    Public Class Folder
        Inherits MAPIFolder

        Friend Sub New(store As MailStore, parent As Folder, name As String, messageClass As String, kind As Integer, id As String)
            MyBase.New(store, parent, name, messageClass, kind, id)
        End Sub
    End Class

    Public Class Folders
        Implements IEnumerable
        Private ReadOnly _owner As MAPIFolder
        Private ReadOnly _roots As List(Of Folder)
        Private _pos As Integer

        Friend Sub New(owner As MAPIFolder, Optional roots As List(Of Folder) = Nothing)
            _owner = owner
            _roots = roots
        End Sub

        Private ReadOnly Property List As List(Of Folder)
            Get
                Return If(_roots, _owner.SubFolders)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ' by name (case-insensitive) or 1-based index
        Default Public ReadOnly Property Item(Index As Object) As MAPIFolder
            Get
                If TypeOf Index Is String Then
                    Dim f = List.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If f Is Nothing Then Throw New COMException("The attempted operation failed.  An object could not be found.")
                    Return f
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        ' a new sub-folder; its items are of the given kind (else of its parent's kind)
        Public Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
            If _owner Is Nothing Then Throw New COMException("Cannot add a folder here.")
            If List.Exists(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New COMException("Cannot create the folder.")
            Dim cls = _owner.DefaultMessageClassName
            If Type IsNot Nothing Then
                Select Case CInt(Type)
                    Case 9 : cls = "IPF.Appointment"
                    Case 10 : cls = "IPF.Contact"
                    Case 11 : cls = "IPF.Journal"
                    Case 12 : cls = "IPF.StickyNote"
                    Case 13 : cls = "IPF.Task"
                    Case 18 : cls = "IPF.Post"
                    Case Else : cls = "IPF.Note"
                End Select
            End If
            Dim f As New Folder(_owner.Store, CType(_owner, Folder), Name, cls, 0, MailStore.NewID())
            _owner.Store.Commit(Sub() _owner.SubFolders.Add(f))
            Return f
        End Function

        Public Sub Remove(Index As Integer)
            Item(Index).Delete()
        End Sub

        Public Function GetFirst() As MAPIFolder
            _pos = 0
            Return GetNext()
        End Function

        Public Function GetNext() As MAPIFolder
            _pos += 1
            Return If(_pos <= List.Count, List(_pos - 1), Nothing)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class _Items
        Implements IEnumerable
        Friend ReadOnly Folder As MAPIFolder
        Private ReadOnly _filters As New List(Of ItemFilter)
        Private _sortKey As String
        Private _sortDesc As Boolean
        Private _view As List(Of ItemBase)
        Private _viewVersion As Integer = -1
        Private _findFilter As ItemFilter
        Private _findPos As Integer
        Private _pos As Integer

        Friend Sub New(folder As MAPIFolder, filter As ItemFilter)
            Me.Folder = folder
            If filter IsNot Nothing Then _filters.Add(filter)
        End Sub

        ' the items that fit the filter, in sort order, as last saved
        Friend ReadOnly Property View As List(Of ItemBase)
            Get
                Folder.Store.Sync()
                If _view Is Nothing OrElse _viewVersion <> Folder.Store.Version Then
                    _view = Folder.ItemList.Where(Function(i) _filters.All(Function(f) f.Matches(i))).ToList()
                    If _sortKey IsNot Nothing Then
                        Dim keyed = _view.Select(Function(i) New KeyValuePair(Of ItemBase, Object)(i, i.FieldValue(_sortKey))).ToList()
                        Dim sorted = keyed.OrderBy(Function(k) k.Value, New ItemFilter.ValueComparer())
                        If _sortDesc Then sorted = keyed.OrderByDescending(Function(k) k.Value, New ItemFilter.ValueComparer())
                        _view = sorted.Select(Function(k) k.Key).ToList()
                    End If
                    _viewVersion = Folder.Store.Version
                End If
                Return _view
            End Get
        End Property

        <Dynamic>
        Public ReadOnly Property Parent As <Dynamic> Object
            Get
                Return Folder
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return View.Count
            End Get
        End Property

        Public Property IncludeRecurrences As Boolean

        <Dynamic>
        Default Public ReadOnly Property Item(Index As Object) As <Dynamic> Object
            Get
                If TypeOf Index Is String Then Return View.Find(Function(i) String.Equals(i.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return View(CInt(Index) - 1)
            End Get
        End Property

        ' a new, unsaved item of a message class or OlItemType (else the folder's kind)
        Public Function Add(Optional Type As Object = Nothing) As <Dynamic> Object
            Dim cls As String
            If Type Is Nothing Then
                cls = Folder.DefaultMessageClass
            ElseIf TypeOf Type Is String Then
                cls = CStr(Type)
            Else
                cls = ItemBase.ClassOfKind(CInt(Type))
            End If
            Dim it = ItemBase.Create(cls, Folder)
            ' a new item carries the fields its folder defines, as an item of the folder's form does
            For Each f In Folder.UserFields
                it.UserProperties.Add(f.Name, f.Type, False)
            Next
            Return it
        End Function

        Public Function Restrict(Filter As String) As Items
            ' Outlook has no empty condition
            If String.IsNullOrWhiteSpace(Filter) Then Throw New COMException("Cannot parse condition. Error at """".")
            Dim r = New Items(Folder, New ItemFilter(Filter)) With {._sortKey = _sortKey, ._sortDesc = _sortDesc}
            r._filters.AddRange(_filters)
            Return r
        End Function

        Public Sub Sort([Property] As String, Optional Descending As Object = False)
            _sortKey = ItemFilter.JetName([Property].Trim().Trim("["c, "]"c))
            _sortDesc = Not TypeOf Descending Is System.Reflection.Missing AndAlso CBool(Descending)
            _viewVersion = -1
        End Sub

        ' the first item that fits a Jet or DASL filter, Nothing where none does
        Public Function Find(Filter As String) As <Dynamic> Object
            _findFilter = New ItemFilter(Filter)
            _findPos = 0
            Return FindNext()
        End Function

        Public Function FindNext() As <Dynamic> Object
            Dim v = View
            While _findFilter IsNot Nothing AndAlso _findPos < v.Count
                _findPos += 1
                If _findFilter.Matches(v(_findPos - 1)) Then Return v(_findPos - 1)
            End While
            Return Nothing
        End Function

        Public Function GetFirst() As <Dynamic> Object
            _pos = 0
            Return GetNext()
        End Function

        Public Function GetNext() As <Dynamic> Object
            _pos += 1
            Return If(_pos >= 1 AndAlso _pos <= View.Count, View(_pos - 1), Nothing)
        End Function

        Public Sub Remove(Index As Integer)
            View(Index - 1).Delete()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return View.ToList().GetEnumerator()
        End Function

        ' the events of the folder: every Items object of one folder raises the same ones
        Public Custom Event ItemAdd As ItemsEvents_ItemAddEventHandler
            AddHandler(value As ItemsEvents_ItemAddEventHandler)
                Folder.OnItemAdd = CType([Delegate].Combine(Folder.OnItemAdd, value), ItemsEvents_ItemAddEventHandler)
            End AddHandler
            RemoveHandler(value As ItemsEvents_ItemAddEventHandler)
                Folder.OnItemAdd = CType([Delegate].Remove(Folder.OnItemAdd, value), ItemsEvents_ItemAddEventHandler)
            End RemoveHandler
            RaiseEvent(Item As Object)
                Folder.OnItemAdd?.Invoke(Item)
            End RaiseEvent
        End Event

        Public Custom Event ItemChange As ItemsEvents_ItemChangeEventHandler
            AddHandler(value As ItemsEvents_ItemChangeEventHandler)
                Folder.OnItemChange = CType([Delegate].Combine(Folder.OnItemChange, value), ItemsEvents_ItemChangeEventHandler)
            End AddHandler
            RemoveHandler(value As ItemsEvents_ItemChangeEventHandler)
                Folder.OnItemChange = CType([Delegate].Remove(Folder.OnItemChange, value), ItemsEvents_ItemChangeEventHandler)
            End RemoveHandler
            RaiseEvent(Item As Object)
                Folder.OnItemChange?.Invoke(Item)
            End RaiseEvent
        End Event

        Public Custom Event ItemRemove As ItemsEvents_ItemRemoveEventHandler
            AddHandler(value As ItemsEvents_ItemRemoveEventHandler)
                Folder.OnItemRemove = CType([Delegate].Combine(Folder.OnItemRemove, value), ItemsEvents_ItemRemoveEventHandler)
            End AddHandler
            RemoveHandler(value As ItemsEvents_ItemRemoveEventHandler)
                Folder.OnItemRemove = CType([Delegate].Remove(Folder.OnItemRemove, value), ItemsEvents_ItemRemoveEventHandler)
            End RemoveHandler
            RaiseEvent()
                Folder.OnItemRemove?.Invoke()
            End RaiseEvent
        End Event
    End Class

    Public Class Items
        Inherits _Items

        Friend Sub New(folder As MAPIFolder, filter As ItemFilter)
            MyBase.New(folder, filter)
        End Sub
    End Class

    ' the fields a folder offers for its items (UserProperties.Add with AddToFolderFields)
    Public Class UserDefinedProperties
        Implements IEnumerable
        Private ReadOnly _folder As MAPIFolder

        Friend Sub New(folder As MAPIFolder)
            _folder = folder
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _folder.UserFields.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As UserDefinedProperty
            Get
                If TypeOf Index Is String Then Return Find(CStr(Index))
                Return _folder.UserFields(CInt(Index) - 1)
            End Get
        End Property

        Public Function Find(Name As String) As UserDefinedProperty
            Return _folder.UserFields.Find(Function(u) String.Equals(u.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Add(Name As String, Type As OlUserPropertyType, Optional DisplayFormat As Object = Nothing, Optional Formula As Object = Nothing) As UserDefinedProperty
            Dim u = Find(Name)
            If u Is Nothing Then
                u = New UserDefinedProperty(_folder, Name, Type)
                _folder.Store.Commit(Sub() _folder.UserFields.Add(u))
            End If
            Return u
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _folder.UserFields.ToList().GetEnumerator()
        End Function
    End Class

    Public Class UserDefinedProperty
        Private ReadOnly _folder As MAPIFolder

        Friend Sub New(folder As MAPIFolder, name As String, type As OlUserPropertyType)
            _folder = folder
            Me.Name = name
            Me.Type = type
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As OlUserPropertyType

        Public Sub Delete()
            _folder.Store.Commit(Sub() _folder.UserFields.Remove(Me))
        End Sub
    End Class

    ' a folder's view: one per folder, kept for this session
    Public Class View
        Private ReadOnly _folder As MAPIFolder

        Friend Sub New(folder As MAPIFolder)
            _folder = folder
            XML = "<?xml version=""1.0""?><view type=""table""><viewname>" & Name & "</viewname><filter></filter></view>"
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return If(_folder.DefaultMessageClassName = "IPF.Contact", "Phone List", "Messages")
            End Get
        End Property

        Public Property XML As String
        Public Property SaveOption As OlViewSaveOption = OlViewSaveOption.olViewSaveOptionThisFolderEveryone

        Public Sub Apply()
        End Sub
    End Class

    Public Class Views
        Implements IEnumerable
        Private ReadOnly _list As List(Of View)

        Friend Sub New(v As View)
            _list = New List(Of View) From {v}
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As View
            Get
                If TypeOf Index Is String Then Return _list.Find(Function(v) v.Name = CStr(Index))
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ' Folder.GetTable: the folder's items as rows of the columns asked for
    Public Class Table
        Private ReadOnly _items As List(Of ItemBase)
        Private _pos As Integer

        Friend Sub New(items As Items)
            _items = items.View.ToList()
            Columns = New Columns()
            For Each c In {"EntryID", "Subject", "CreationTime", "LastModificationTime", "MessageClass"}
                Columns.Add(c)
            Next
        End Sub

        Public ReadOnly Property Columns As Columns

        Public ReadOnly Property EndOfTable As Boolean
            Get
                Return _pos >= _items.Count
            End Get
        End Property

        Public Function GetNextRow() As Row
            _pos += 1
            Return If(_pos <= _items.Count, New Row(Me, _items(_pos - 1)), Nothing)
        End Function
    End Class

    Public Class Columns
        Implements IEnumerable
        Friend ReadOnly Names As New List(Of String)

        Public ReadOnly Property Count As Integer
            Get
                Return Names.Count
            End Get
        End Property

        Public Function Add(Name As String) As Object
            Names.Add(Name)
            Return Name
        End Function

        Public Sub RemoveAll()
            Names.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Names.GetEnumerator()
        End Function
    End Class

    Public Class Row
        Private ReadOnly _table As Table
        Private ReadOnly _item As ItemBase

        Friend Sub New(table As Table, item As ItemBase)
            _table = table
            _item = item
        End Sub

        ' a column's value by name or 1-based index
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Dim name = If(TypeOf Index Is String, CStr(Index), _table.Columns.Names(CInt(Index) - 1))
                If Not _table.Columns.Names.Exists(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)) Then Throw New COMException("The column " & name & " is not in the table.")
                Return _item.FieldValue(ItemFilter.DaslName(name))
            End Get
        End Property
    End Class
    ' the results of a search (the parts only declare the type)
    Public Class Results
    End Class
End Namespace
