' Stand-in for Outlook's Application and NameSpace (Microsoft.Office.Interop.Outlook): the session
' over the mailbox that MailStore keeps in its file. Every Application of a process is the same
' Outlook: one session, one set of explorers and inspectors.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

<Assembly: InternalsVisibleTo("Outlook")>
<Assembly: InternalsVisibleTo("Interop.Redemption")>

Namespace Microsoft.Office.Interop.Outlook

    Public Delegate Sub ApplicationEvents_11_QuitEventHandler()
    Public Delegate Sub ApplicationEvents_11_ItemSendEventHandler(Item As Object, ByRef Cancel As Boolean)
    Public Delegate Sub ApplicationEvents_11_NewMailExEventHandler(EntryIDCollection As String)
    Public Delegate Sub ApplicationEvents_11_StartupEventHandler()
    Public Delegate Sub ApplicationEvents_11_MAPILogonCompleteEventHandler()
    Public Delegate Sub ApplicationEvents_11_BeforeFolderSharingDialogEventHandler(FolderToShare As MAPIFolder, ByRef Cancel As Boolean)

    Public Interface _Application
        ReadOnly Property Application As Application
        ReadOnly Property Session As [NameSpace]
        ReadOnly Property Explorers As Explorers
        ReadOnly Property Inspectors As Inspectors
        ReadOnly Property Version As String
        ReadOnly Property Name As String
        Function GetNamespace(Type As String) As [NameSpace]
        Function ActiveExplorer() As Explorer
        Function ActiveInspector() As Inspector
        Function ActiveWindow() As Object
        Function CreateItem(ItemType As OlItemType) As <Dynamic> Object
        Function CreateItemFromTemplate(TemplatePath As String, Optional InFolder As Object = Nothing) As <Dynamic> Object
        Sub Quit()
    End Interface

    Public Interface ApplicationEvents_11_Event
        Event Quit As ApplicationEvents_11_QuitEventHandler
        Event ItemSend As ApplicationEvents_11_ItemSendEventHandler
        Event NewMailEx As ApplicationEvents_11_NewMailExEventHandler
        Event Startup As ApplicationEvents_11_StartupEventHandler
        Event MAPILogonComplete As ApplicationEvents_11_MAPILogonCompleteEventHandler
        Event BeforeFolderSharingDialog As ApplicationEvents_11_BeforeFolderSharingDialogEventHandler
    End Interface

    <ComImport, Guid("00063001-0000-0000-C000-000000000046"), CoClass(GetType(ApplicationClass))>
    Public Interface Application
        Inherits _Application, ApplicationEvents_11_Event
    End Interface

    <ComVisible(True), ProgId("Outlook.Application"), ClassInterface(ClassInterfaceType.None)>
    Public Class ApplicationClass
        Implements Application

        ' the Applications of this process; the first is the one items and folders report
        Friend Shared ReadOnly Instances As New List(Of ApplicationClass)

        Friend Shared ReadOnly Property Current As ApplicationClass
            Get
                SyncLock Instances
                    If Instances.Count = 0 Then Return New ApplicationClass()
                    Return Instances(0)
                End SyncLock
            End Get
        End Property

        ' the thread's message loop, where it has one: the Outlook host's Quit arrives through it
        Private ReadOnly _context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current

        Public Sub New()
            SyncLock Instances
                Instances.Add(Me)
            End SyncLock
            If [NameSpace].Shared Is Nothing Then [NameSpace].Shared = New [NameSpace](Me)
            RunningOutlook.Watch()
        End Sub

        Public Event Quit As ApplicationEvents_11_QuitEventHandler Implements ApplicationEvents_11_Event.Quit
        Public Event ItemSend As ApplicationEvents_11_ItemSendEventHandler Implements ApplicationEvents_11_Event.ItemSend
        Public Event NewMailEx As ApplicationEvents_11_NewMailExEventHandler Implements ApplicationEvents_11_Event.NewMailEx
        Public Event Startup As ApplicationEvents_11_StartupEventHandler Implements ApplicationEvents_11_Event.Startup
        Public Event MAPILogonComplete As ApplicationEvents_11_MAPILogonCompleteEventHandler Implements ApplicationEvents_11_Event.MAPILogonComplete
        Public Event BeforeFolderSharingDialog As ApplicationEvents_11_BeforeFolderSharingDialogEventHandler Implements ApplicationEvents_11_Event.BeforeFolderSharingDialog

        ' for the host (OfficeHost): Outlook has started and logged on
        Friend Sub OnStartup()
            RaiseEvent Startup()
            RaiseEvent MAPILogonComplete()
        End Sub

        Friend Sub OnItemSend(item As Object, ByRef cancel As Boolean)
            For Each a In Instances.ToList()
                a.RaiseItemSend(item, cancel)
            Next
        End Sub

        Private Sub RaiseItemSend(item As Object, ByRef cancel As Boolean)
            RaiseEvent ItemSend(item, cancel)
        End Sub

        ' for the host: new mail arrived (the entry IDs, comma-separated)
        Friend Sub OnNewMail(ids As String)
            For Each a In Instances.ToList()
                a.RaiseNewMail(ids)
            Next
        End Sub

        Private Sub RaiseNewMail(ids As String)
            RaiseEvent NewMailEx(ids)
        End Sub

        Public ReadOnly Property Application As Application Implements _Application.Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Session As [NameSpace] Implements _Application.Session
            Get
                Return [NameSpace].Shared
            End Get
        End Property

        Public ReadOnly Property Version As String Implements _Application.Version
            Get
                Return "16.0.0.0"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements _Application.Name
            Get
                Return "Outlook"
            End Get
        End Property

        Public ReadOnly Property Explorers As Explorers Implements _Application.Explorers
            Get
                Return Explorers.All
            End Get
        End Property

        Public ReadOnly Property Inspectors As Inspectors Implements _Application.Inspectors
            Get
                Return Inspectors.All
            End Get
        End Property

        Public Function GetNamespace(Type As String) As [NameSpace] Implements _Application.GetNamespace
            Return Session
        End Function

        ' the explorer last activated; Outlook running without a window has one on the Inbox
        Public Function ActiveExplorer() As Explorer Implements _Application.ActiveExplorer
            If Explorers.Count = 0 Then Explorers.All.Open(Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox))
            Return Explorers.Active
        End Function

        Public Function ActiveInspector() As Inspector Implements _Application.ActiveInspector
            Return Inspectors.Active
        End Function

        Public Function ActiveWindow() As Object Implements _Application.ActiveWindow
            Return If(CObj(ActiveInspector()), ActiveExplorer())
        End Function

        ' a new, unsaved item; it is saved to the default folder of its kind
        Public Function CreateItem(ItemType As OlItemType) As <Dynamic> Object Implements _Application.CreateItem
            Dim folder As OlDefaultFolders
            Select Case ItemType
                Case OlItemType.olAppointmentItem : folder = OlDefaultFolders.olFolderCalendar
                Case OlItemType.olContactItem, OlItemType.olDistributionListItem : folder = OlDefaultFolders.olFolderContacts
                Case OlItemType.olTaskItem : folder = OlDefaultFolders.olFolderTasks
                Case OlItemType.olJournalItem : folder = OlDefaultFolders.olFolderJournal
                Case OlItemType.olNoteItem : folder = OlDefaultFolders.olFolderNotes
                Case OlItemType.olPostItem : folder = OlDefaultFolders.olFolderInbox
                Case Else : folder = OlDefaultFolders.olFolderDrafts
            End Select
            Return ItemBase.Create(ItemBase.ClassOfKind(CInt(ItemType)), Session.GetDefaultFolder(folder))
        End Function

        ' a new, unsaved item from a file written by SaveAs
        Public Function CreateItemFromTemplate(TemplatePath As String, Optional InFolder As Object = Nothing) As <Dynamic> Object Implements _Application.CreateItemFromTemplate
            Dim x As Xml.Linq.XElement
            Try
                x = Xml.Linq.XElement.Load(TemplatePath)
            Catch ex As Exception
                Throw New COMException("Cannot open file: " & TemplatePath)
            End Try
            Dim target = If(TryCast(InFolder, MAPIFolder), Session.GetDefaultFolder(OlDefaultFolders.olFolderDrafts))
            Dim it = ItemBase.FromXml(x, target)
            it.Props("EntryID") = MailStore.NewID()
            it.Props("CreationTime") = Date.Now
            it.SavedXml = Nothing
            it.Dirty = True
            Return it
        End Function

        Public Sub DoQuit() Implements _Application.Quit
            If Quitting Then Return ' called again from a Quit handler: Outlook quits once
            Quitting = True
            RunningOutlook.Leave()
            For Each a In Instances.ToList()
                a.RaiseQuit()
            Next
            SyncLock Instances
                Instances.Clear()
            End SyncLock
            Quitting = False
        End Sub
        Private Shared Quitting As Boolean

        Private Sub RaiseQuit()
            RaiseEvent Quit()
        End Sub

        ' the Outlook host (another process) has quit: this process's Applications raise Quit
        Friend Shared Sub HostQuit()
            Dim all As List(Of ApplicationClass)
            SyncLock Instances
                all = Instances.ToList()
                Instances.Clear()
            End SyncLock
            For Each a In all
                If a._context Is Nothing Then a.RaiseQuit() Else a._context.Post(Sub(s) a.RaiseQuit(), Nothing)
            Next
        End Sub
    End Class

    Public Class _NameSpace
        Friend Sub New(app As ApplicationClass)
            Application = app
        End Sub

        Public ReadOnly Property Application As Application

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return CType(Me, [NameSpace])
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return "MAPI"
            End Get
        End Property

        Friend ReadOnly Property Data As MailStore
            Get
                Return MailStore.Main
            End Get
        End Property

        ' the mailbox's user: the store file's "user"/"address", else the account of this machine
        Public ReadOnly Property CurrentUser As Recipient
            Get
                Data.Sync()
                Return New Recipient(Nothing, If(Data.UserName, Environment.UserName), If(Data.UserAddress, Environment.UserName & "@" & Environment.MachineName), 0)
            End Get
        End Property

        Public ReadOnly Property CurrentProfileName As String
            Get
                Return "Outlook"
            End Get
        End Property

        Public ReadOnly Property MAPIOBJECT As Object
            Get
                Return Me
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Dim f = Data.DefaultFolder(FolderType)
            If f Is Nothing Then Throw New COMException("The folder could not be found.")
            Return f
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing) As MAPIFolder
            Dim f = MailStore.FindFolder(EntryIDFolder)
            If f Is Nothing Then Throw New COMException("The operation failed. An object could not be found.")
            Return f
        End Function

        Public Function GetSelectNamesDialog() As SelectNamesDialog
            Return New SelectNamesDialog()
        End Function

        Public Function GetItemFromID(EntryIDItem As String, Optional EntryIDStore As Object = Nothing) As <Dynamic> Object
            Dim it = MailStore.FindItem(EntryIDItem)
            If it Is Nothing Then Throw New COMException("The operation failed. An object could not be found.")
            Return it
        End Function

        ' the top-level folders: the root of each store
        Public ReadOnly Property Folders As Folders
            Get
                Dim main = Data
                Return New Folders(Nothing, MailStore.Stores.Select(Function(s) s.Root).ToList())
            End Get
        End Property

        ' the master category list (kept for the session)
        Public ReadOnly Property Categories As New Categories()

        Public ReadOnly Property Stores As Stores
            Get
                Dim main = Data
                Return New Stores()
            End Get
        End Property

        ' opens (or makes) a data file of the stand-in's form and adds its folders to the session
        Public Sub AddStore(Store As Object)
            Dim path = IO.Path.GetFullPath(CStr(Store))
            Dim main = Data
            If MailStore.Stores.Exists(Function(s) String.Equals(IO.Path.GetFullPath(s.FilePath), path, StringComparison.OrdinalIgnoreCase)) Then Return
            MailStore.Stores.Add(New MailStore(path, IO.Path.GetFileNameWithoutExtension(path)))
        End Sub

        Public Sub RemoveStore(Folder As MAPIFolder)
            If Folder.Store Is Data Then Throw New COMException("The default store cannot be removed.")
            MailStore.Stores.Remove(Folder.Store)
        End Sub

        ' the folder picked in a plain dialog, Nothing where cancelled
        Public Function PickFolder() As MAPIFolder
            Return FolderPicker.Pick(Folders)
        End Function

        ' dialling is a device: nothing happens
        Public Sub Dial(Optional ContactItem As Object = Nothing)
        End Sub

        Public Sub Logon(Optional Profile As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing, Optional NewSession As Object = Nothing)
        End Sub

        Public Sub Logoff()
        End Sub

        Public ReadOnly Property Accounts As Accounts
            Get
                Return New Accounts(CurrentUser)
            End Get
        End Property
    End Class

    Public Class [NameSpace]
        Inherits _NameSpace
        Friend Shared [Shared] As [NameSpace]

        Friend Sub New(app As ApplicationClass)
            MyBase.New(app)
        End Sub
    End Class

    Public Class Stores
        Implements IEnumerable

        Public ReadOnly Property Count As Integer
            Get
                Return MailStore.Stores.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Store
            Get
                If TypeOf Index Is String Then Return New Store(MailStore.Stores.First(Function(s) String.Equals(s.DisplayName, CStr(Index), StringComparison.OrdinalIgnoreCase)))
                Return New Store(MailStore.Stores(CInt(Index) - 1))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return MailStore.Stores.Select(Function(s) New Store(s)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Store
        Friend ReadOnly Data As MailStore

        Friend Sub New(data As MailStore)
            Me.Data = data
        End Sub

        Public ReadOnly Property DisplayName As String
            Get
                Return Data.DisplayName
            End Get
        End Property

        Public ReadOnly Property StoreID As String
            Get
                Return Data.StoreID
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return Data.DefaultFolder(FolderType)
        End Function
    End Class

    Public Class Accounts
        Implements IEnumerable
        Private ReadOnly _list As List(Of Account)

        Friend Sub New(user As Recipient)
            _list = New List(Of Account) From {New Account(user)}
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Account
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ' the mailbox's one account: a POP3 account of its user's address
    Public Class Account
        Private ReadOnly _user As Recipient

        Friend Sub New(user As Recipient)
            _user = user
        End Sub

        Public ReadOnly Property AccountType As OlAccountType
            Get
                Return OlAccountType.olPop3
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return _user.Address
            End Get
        End Property

        Public ReadOnly Property SmtpAddress As String
            Get
                Return _user.Address
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return _user.Name
            End Get
        End Property
    End Class

    Public Delegate Sub SyncObjectEvents_SyncEndEventHandler()

    ' a send/receive group (the parts only declare one, with its SyncEnd event)
    Public Class SyncObject
        Public Event SyncEnd As SyncObjectEvents_SyncEndEventHandler
    End Class

End Namespace
