''' <summary>
''' The picker that other parts create as "ContactList.List": they set the folder and store to
''' search (and a restriction to open pre-filtered), call searchany with the window title and the
''' list's section of sosystemfolder.ini, then read DialogCancel and slist (row 0: 0 = name,
''' 7 = EntryID). SearchAny reports back through the Shared fields.
''' </summary>
Public Class List
    Public Shared DialogCancel1 As Boolean
    Public Shared slist1 As Object
    Public Shared RefreshMyList As String
    Public Shared messageidShared As String
    Public Shared my_FolderID As String

    Public FolderID As String = ""
    Public StoreID As String = ""
    Public ContactFolderID As String = ""
    Public restrictclause As String = ""

    Public ReadOnly Property DialogCancel As Boolean
        Get
            Return DialogCancel1
        End Get
    End Property

    Public ReadOnly Property slist As Object
        Get
            Return slist1
        End Get
    End Property

    ' shows the list modally; a pick ends it (DialogResult OK) and leaves DialogCancel False,
    ' closing it sets DialogCancel True
    Public Sub searchany(SearchName As String, SearchList As String)
        Dim dialog As New SearchAny(FolderID, StoreID, restrictclause, SearchName, SearchList)
        dialog.ShowDialog()
    End Sub
End Class
