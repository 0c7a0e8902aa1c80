' Stand-in for Outlook's Application and NameSpace (Microsoft.Office.Interop.Outlook): the
' session over the one mailbox that MailStore keeps in its file.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderNotes = 12
        olFolderTasks = 13
        olFolderDrafts = 16
    End Enum

    Public Delegate Sub ApplicationEvents_11_QuitEventHandler()

    Public Interface _Application
        ReadOnly Property Session As [NameSpace]
        Function GetNamespace(Type As String) As [NameSpace]
        Sub Quit()
    End Interface

    Public Interface ApplicationEvents_11_Event
        Event Quit As ApplicationEvents_11_QuitEventHandler
    End Interface

    <ComImport, Guid("00063001-0000-0000-C000-000000000046"), CoClass(GetType(ApplicationClass))>
    Public Interface Application
        Inherits _Application, ApplicationEvents_11_Event
    End Interface

    <ComVisible(True), ProgId("Outlook.Application"), ClassInterface(ClassInterfaceType.None)>
    Public Class ApplicationClass
        Implements Application

        ' GetObject(, "Outlook.Application") returns the running one
        Friend Shared Running As ApplicationClass
        Private ReadOnly _session As [NameSpace]

        Public Sub New()
            _session = New [NameSpace](Me)
            Running = Me
        End Sub

        Public Event Quit As ApplicationEvents_11_QuitEventHandler Implements ApplicationEvents_11_Event.Quit

        Public ReadOnly Property Session As [NameSpace] Implements _Application.Session
            Get
                Return _session
            End Get
        End Property

        Public Function GetNamespace(Type As String) As [NameSpace] Implements _Application.GetNamespace
            Return _session
        End Function

        Public Sub DoQuit() Implements _Application.Quit
            RaiseEvent Quit()
            If Running Is Me Then Running = Nothing
        End Sub
    End Class

    Public Class [NameSpace]
        Friend ReadOnly Store As MailStore

        Friend Sub New(app As ApplicationClass)
            Application = app
            Store = New MailStore(Me)
        End Sub

        Public ReadOnly Property Application As Application

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return Store.Root.SubFolders.Find(Function(f) f.DefaultKind = FolderType)
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
            Dim f = Store.FindFolder(EntryIDFolder)
            If f Is Nothing Then Throw New COMException("The folder " & EntryIDFolder & " was not found.")
            Return f
        End Function

        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As Object
            Dim it = Store.FindItem(EntryIDItem)
            If it Is Nothing Then Throw New COMException("The item " & EntryIDItem & " was not found.")
            Return it
        End Function

        ' the top-level folders: one store
        Public ReadOnly Property Folders As Folders
            Get
                Return New Folders(Nothing, New List(Of Folder) From {Store.Root})
            End Get
        End Property
    End Class
End Namespace
