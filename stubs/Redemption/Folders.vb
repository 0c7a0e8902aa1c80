' Stand-in for Redemption's folders (RDOFolder, RDOFolder2, RDOFolders) and RDOItems over the
' Outlook stand-in's folders and items.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Class RDOFolder
        Friend ReadOnly Folder As MAPIFolder
        ' folder settings Redemption offers beyond Outlook's, for this session
        Private Shared ReadOnly Settings As New Dictionary(Of String, Object)

        Friend Sub New(folder As MAPIFolder)
            Me.Folder = folder
        End Sub

        Public Property Name As String
            Get
                Return Folder.Name
            End Get
            Set(value As String)
                Folder.Store.Commit(Sub() Folder.Name = value)
            End Set
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return Folder.EntryID
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return Folder.StoreID
            End Get
        End Property

        Public Property Description As String
            Get
                Return Folder.Description
            End Get
            Set(value As String)
                Folder.Description = value
            End Set
        End Property

        Public ReadOnly Property DefaultMessageClass As String
            Get
                Return Folder.DefaultMessageClass
            End Get
        End Property

        Public ReadOnly Property Parent As RDOFolder
            Get
                Return If(Folder.ParentFolder Is Nothing, Nothing, New RDOFolder2(Folder.ParentFolder))
            End Get
        End Property

        Public ReadOnly Property Items As RDOItems
            Get
                Return New RDOItems(Folder.Items)
            End Get
        End Property

        Public ReadOnly Property Folders As RDOFolders
            Get
                Return New RDOFolders(Folder)
            End Get
        End Property

        Private Property Setting(name As String, dflt As Object) As Object
            Get
                Dim v As Object = Nothing
                Return If(Settings.TryGetValue(EntryID & name, v), v, dflt)
            End Get
            Set(value As Object)
                Settings(EntryID & name) = value
            End Set
        End Property

        Public Property ShowAsOutlookAB As Boolean
            Get
                Return CBool(Setting("AB", False))
            End Get
            Set(value As Boolean)
                Setting("AB", False) = value
            End Set
        End Property

        Public Property AddressBookName As String
            Get
                Return CStr(Setting("ABName", Name))
            End Get
            Set(value As String)
                Setting("ABName", Name) = value
            End Set
        End Property

        Public Sub Delete()
            Folder.Delete()
        End Sub
    End Class

    Public Class RDOFolder2
        Inherits RDOFolder

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder)
        End Sub
    End Class

    Public Class RDOFolders
        Implements IEnumerable
        Private ReadOnly _folder As MAPIFolder

        Friend Sub New(folder As MAPIFolder)
            _folder = folder
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _folder.Folders.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOFolder
            Get
                Return New RDOFolder2(_folder.Folders(Index))
            End Get
        End Property

        Public Function Add(Name As String, Optional FolderType As Object = Nothing) As RDOFolder
            Return New RDOFolder2(_folder.Folders.Add(Name, FolderType))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _folder.SubFolders.Select(Function(f) New RDOFolder2(f)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class RDOItems
        Implements IEnumerable
        Friend ReadOnly Items As _Items

        Friend Sub New(items As _Items)
            Me.Items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return MessageItem.Wrap(Items(Index))
            End Get
        End Property

        Public Function Add(Optional Type As Object = Nothing) As Object
            Return MessageItem.Wrap(Items.Add(Type))
        End Function

        Public Function Restrict(Filter As String) As RDOItems
            Return New RDOItems(Items.Restrict(Filter))
        End Function

        Public Sub Sort(Columns As Object, Optional Descending As Object = False)
            Items.Sort(CStr(Columns), Descending)
        End Sub

        Public Function Find(Filter As String) As Object
            Return MessageItem.Wrap(Items.Find(Filter))
        End Function

        Public Function GetFirst() As Object
            Return MessageItem.Wrap(Items.GetFirst())
        End Function

        Public Sub Remove(Index As Integer)
            Items.Remove(Index)
        End Sub

        ' the items of the given EntryIDs into a folder
        Public Sub MoveMultiple(EntryIDs As Object, DestFolder As Object)
            Dim dest = CType(MessageItem.Unwrap(DestFolder), MAPIFolder)
            For Each id In Ids(EntryIDs)
                MailStore.FindItem(id)?.Move(dest)
            Next
        End Sub

        Public Sub CopyMultiple(EntryIDs As Object, DestFolder As Object)
            Dim dest = CType(MessageItem.Unwrap(DestFolder), MAPIFolder)
            For Each id In Ids(EntryIDs)
                Dim it = MailStore.FindItem(id)
                If it IsNot Nothing Then CType(MessageItem.Wrap(it), MessageItem).CopyTo(dest)
            Next
        End Sub

        Private Shared Function Ids(entryIDs As Object) As List(Of String)
            If TypeOf entryIDs Is String Then Return CStr(entryIDs).Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries).ToList()
            Return CType(entryIDs, IEnumerable).Cast(Of Object)().Where(Function(o) o IsNot Nothing AndAlso CStr(o) <> "").Select(Function(o) CStr(o)).ToList()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.View.Select(Function(i) MessageItem.Wrap(i)).ToList().GetEnumerator()
        End Function
    End Class
End Namespace
