' Stand-in for Redemption's session objects (RDOSession, stores, address book, MAPIUtils,
' SafeCurrentUser): they work over the Outlook stand-in's mailbox, with the same EntryIDs.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    Public Enum rdoDefaultFolders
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

    Public Enum rdoSaveAsType
        olTXT = 0
        olRTF = 1
        olTemplate = 2
        olMSG = 3
        olDoc = 4
        olHTML = 5
        olVCard = 6
        olVCal = 7
        olICal = 8
        olMSGUnicode = 9
        olRFC822 = 1024
    End Enum

    Public Enum rdoUserPropertyType
        olText = 1
        olNumber = 3
        olDateTime = 5
        olYesNo = 6
        olDuration = 7
        olKeywords = 11
        olPercent = 12
        olCurrency = 14
        olInteger = 20
    End Enum

    Public Class IRDOSession
        Private _logged As Boolean

        Friend ReadOnly Property Ns As [NameSpace]
            Get
                Return ApplicationClass.Current.Session
            End Get
        End Property

        Public Sub Logon(Optional ProfileName As Object = Nothing, Optional Password As Object = Nothing, Optional ShowDialog As Object = Nothing,
                         Optional NewSession As Object = Nothing, Optional ParentWindowHandle As Object = Nothing, Optional NoMail As Object = Nothing)
            _logged = True
        End Sub

        Public Sub Logoff()
            _logged = False
        End Sub

        ' handing over Outlook's session logs this one on to the same mailbox
        Public Property MAPIOBJECT As Object
            Get
                Return Ns
            End Get
            Set(value As Object)
                _logged = True
            End Set
        End Property

        Public Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder
            Return New RDOFolder2(Ns.GetDefaultFolder(CType(FolderType, OlDefaultFolders)))
        End Function

        Public Function GetFolderFromID(EntryIDFolder As String, Optional EntryIDStore As Object = Nothing, Optional Flags As Object = Nothing) As RDOFolder
            Return New RDOFolder2(Ns.GetFolderFromID(EntryIDFolder))
        End Function

        Public Function GetMessageFromID(EntryIDMessage As String, Optional EntryIDStore As Object = Nothing, Optional Flags As Object = Nothing) As Object
            Return MessageItem.Wrap(Ns.GetItemFromID(EntryIDMessage))
        End Function

        ' the RDO object of an Outlook item or folder
        Public Function GetRDOObjectFromOutlookObject(OutlookObject As Object, Optional ReturnStoreObject As Object = Nothing) As Object
            Return MessageItem.Wrap(MessageItem.Unwrap(OutlookObject))
        End Function

        ' a message from a file written by SaveAs(…, olMSG); not in any folder until moved
        Public Function GetMessageFromMsgFile(FileName As String, Optional CreateNew As Object = False) As Object
            Dim drafts = Ns.GetDefaultFolder(OlDefaultFolders.olFolderDrafts)
            If CBool(CreateNew) Then Return MessageItem.Wrap(drafts.Items.Add())
            Return MessageItem.Wrap(ApplicationClass.Current.CreateItemFromTemplate(FileName, drafts))
        End Function

        Public Function PickFolder() As RDOFolder
            Dim f = Ns.PickFolder()
            Return If(f Is Nothing, Nothing, New RDOFolder2(f))
        End Function

        Public ReadOnly Property AddressBook As RDOAddressBook
            Get
                Return New RDOAddressBook()
            End Get
        End Property

        Public ReadOnly Property CurrentUser As RDOAddressEntry
            Get
                Dim u = Ns.CurrentUser
                Return New RDOAddressEntry(u.Name, u.Address)
            End Get
        End Property

        Public ReadOnly Property Stores As RDOStores
            Get
                Return New RDOStores(Ns)
            End Get
        End Property
    End Class

    <ComVisible(True), ProgId("Redemption.RDOSession")>
    Public Class RDOSession
        Inherits IRDOSession
    End Class

    Public Class RDOStores
        Implements IEnumerable
        Private ReadOnly _ns As [NameSpace]

        Friend Sub New(ns As [NameSpace])
            _ns = ns
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _ns.Stores.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOStore
            Get
                Return New RDOStore(_ns.Stores(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _ns.Stores.Cast(Of Store)().Select(Function(s) New RDOStore(s)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class RDOStore
        Private ReadOnly _store As Store

        Friend Sub New(store As Store)
            _store = store
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _store.DisplayName
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return _store.StoreID
            End Get
        End Property

        Public Function GetDefaultFolder(FolderType As rdoDefaultFolders) As RDOFolder
            Return New RDOFolder2(_store.GetDefaultFolder(CType(FolderType, OlDefaultFolders)))
        End Function
    End Class

    Public Class RDOAddressBook
        ' an entry ID as the Outlook stand-in gives it ("SMTP:address|name")
        Public Function GetAddressEntryFromID(EntryID As String) As RDOAddressEntry
            Dim s = If(EntryID, "")
            If s.StartsWith("SMTP:", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(5)
            Dim parts = s.Split("|"c)
            Return New RDOAddressEntry(If(parts.Length > 1, parts(1), parts(0)), parts(0))
        End Function
    End Class

    Public Class RDOAddressEntry
        ' an SMTP entry: no Exchange user behind it
        Public Function GetExchangeUser() As Object
            Return Nothing
        End Function

        Friend Sub New(name As String, address As String)
            Me.Name = name
            Me.Address = address
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String

        Public ReadOnly Property SMTPAddress As String
            Get
                Return Address
            End Get
        End Property

        Public ReadOnly Property Type As String
            Get
                Return "SMTP"
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return "SMTP:" & Address & "|" & Name
            End Get
        End Property

        ' PR_DISPLAY_NAME, PR_ADDRTYPE, PR_EMAIL_ADDRESS, PR_SMTP_ADDRESS
        Public ReadOnly Property Fields(PropTag As Object) As Object
            Get
                Dim tag = If(TypeOf PropTag Is String, CStr(PropTag), "0x" & CInt(PropTag).ToString("x8"))
                Select Case tag.Substring(Math.Max(0, tag.Length - 8), 4).ToLowerInvariant()
                    Case "3001" : Return Name
                    Case "3002" : Return Type
                    Case "3003", "39fe" : Return Address
                End Select
                Return Nothing
            End Get
        End Property
    End Class

    ' MAPIUtils.AddressBook: the contacts to choose from in a plain dialog
    <ComVisible(True), ProgId("Redemption.MAPIUtils")>
    Public Class MAPIUtils
        Public Property MAPIOBJECT As Object

        Public Function AddressBook(Optional Recipients As Object = Nothing, Optional Title As Object = "Address Book", Optional OneAddress As Object = False,
                                    Optional ForceResolution As Object = False, Optional RecipLists As Object = 1, Optional ToLabel As Object = "To",
                                    Optional CcLabel As Object = "Cc", Optional BccLabel As Object = "Bcc", Optional ParentWindow As Object = Nothing) As Object
            Dim entries As New List(Of RDOAddressEntry)
            Dim ns = ApplicationClass.Current.Session
            For Each s As Store In ns.Stores
                Dim walk As Action(Of MAPIFolder) = Nothing
                walk = Sub(f)
                           For Each c In f.Items.OfType(Of ContactItem)()
                               If c.Email1Address <> "" Then entries.Add(New RDOAddressEntry(c.FullName, c.Email1Address))
                           Next
                           For Each sf As MAPIFolder In f.Folders : walk(sf) : Next
                       End Sub
                walk(s.Data.Root)
            Next
            Using f As New Windows.Forms.Form With {.Text = CStr(Title), .Width = 400, .Height = 500}
                Dim list As New Windows.Forms.ListBox With {.Dock = Windows.Forms.DockStyle.Fill, .SelectionMode = If(CBool(OneAddress), Windows.Forms.SelectionMode.One, Windows.Forms.SelectionMode.MultiExtended)}
                For Each e In entries : list.Items.Add(e.Name & " <" & e.Address & ">") : Next
                Dim ok As New Windows.Forms.Button With {.Text = CStr(ToLabel), .DialogResult = Windows.Forms.DialogResult.OK, .Dock = Windows.Forms.DockStyle.Bottom}
                f.Controls.AddRange({list, ok})
                f.AcceptButton = ok
                Dim chosen As New Collection()
                If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    For Each i As Integer In list.SelectedIndices : chosen.Add(entries(i)) : Next
                End If
                Return chosen
            End Using
        End Function
    End Class

    <ComVisible(True), ProgId("Redemption.SafeCurrentUser")>
    Public Class SafeCurrentUser
        Private ReadOnly Property User As Recipient
            Get
                Return ApplicationClass.Current.Session.CurrentUser
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return User.Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return User.Address
            End Get
        End Property

        Public ReadOnly Property SMTPAddress As String
            Get
                Return User.Address
            End Get
        End Property
    End Class
End Namespace
