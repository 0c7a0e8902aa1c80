' Stand-in for Outlook folders (MAPIFolder/Folder), Folders and Items: folders are the CRM's tables,
' their items the rows.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Class MAPIFolder
        Friend ReadOnly Store As MailStore
        Friend ReadOnly ParentFolder As Folder
        Friend ReadOnly SubFolders As New List(Of Folder)
        Friend ReadOnly ItemList As New List(Of ItemBase)
        Friend DefaultKind As Integer

        Friend Sub New(store As MailStore, parent As Folder, name As String, messageClass As String, kind As Integer, id As String)
            Me.Store = store
            ParentFolder = parent
            Me.Name = name
            DefaultMessageClassName = messageClass
            DefaultKind = kind
            EntryID = id
        End Sub

        Public Property Name As String
        Public ReadOnly Property EntryID As String
        Friend Property DefaultMessageClassName As String

        Public ReadOnly Property StoreID As String
            Get
                Return Store.StoreID
            End Get
        End Property

        Public ReadOnly Property Parent As Object
            Get
                If ParentFolder Is Nothing Then Return Store.Session
                Return ParentFolder
            End Get
        End Property

        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(Me, SubFolders)
            End Get
        End Property

        Public ReadOnly Property Items As Items
            Get
                Return New Items(Me, ItemList)
            End Get
        End Property

        Public ReadOnly Property FolderPath As String
            Get
                Return If(ParentFolder Is Nothing, "\\" & Name, ParentFolder.FolderPath & "\" & Name)
            End Get
        End Property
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
        Private ReadOnly _list As List(Of Folder)

        Friend Sub New(owner As MAPIFolder, list As List(Of Folder))
            _owner = owner
            _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ' by name (case-insensitive) or 1-based index
        Default Public ReadOnly Property Item(Index As Object) As MAPIFolder
            Get
                If TypeOf Index Is String Then
                    Dim f = _list.Find(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If f Is Nothing Then Throw New COMException("The folder """ & CStr(Index) & """ was not found.")
                    Return f
                End If
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Items
        Implements IEnumerable
        Private ReadOnly _folder As MAPIFolder
        Private ReadOnly _list As List(Of ItemBase)
        Private _findFilter As String
        Private _findPos As Integer

        Friend Sub New(folder As MAPIFolder, list As List(Of ItemBase))
            _folder = folder
            _list = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return _list.Find(Function(i) String.Equals(i.Subject, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        ' the first item that fits a Jet or DASL filter, Nothing where none does
        Public Function Find(Filter As String) As Object
            _findFilter = Filter
            _findPos = 0
            Return FindNext()
        End Function

        Public Function FindNext() As Object
            Dim f = New ItemFilter(_findFilter)
            While _findPos < _list.Count
                _findPos += 1
                If f.Matches(_list(_findPos - 1)) Then Return _list(_findPos - 1)
            End While
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class
End Namespace
