' Stand-in for Redemption's message objects: RDOMail and its kinds, the Safe*Item wrappers, their
' fields (by MAPI tag, DASL name or field name), user properties, attachments and recipients,
' and SaveAs as an RFC 822 (.eml) file. Each wraps an item of the Outlook stand-in; members not
' named here pass through to that item, as Safe*Item does with Outlook's.
Imports System.Dynamic
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualBasic.CompilerServices

Namespace Redemption

    Public Class MessageItem
        Inherits DynamicObject
        Friend Target As ItemBase

        ' ---- RDO objects for Outlook objects and back
        Friend Shared Function Wrap(o As Object) As Object
            If TypeOf o Is ContactItem Then Return New RDOContactItem With {.Target = CType(o, ItemBase)}
            If TypeOf o Is TaskItem Then Return New RDOTaskItem With {.Target = CType(o, ItemBase)}
            If TypeOf o Is AppointmentItem Then Return New RDOAppointmentItem With {.Target = CType(o, ItemBase)}
            If TypeOf o Is PostItem Then Return New RDOPostItem With {.Target = CType(o, ItemBase)}
            If TypeOf o Is ItemBase Then Return New RDOMail With {.Target = CType(o, ItemBase)}
            If TypeOf o Is MAPIFolder Then Return New RDOFolder2(CType(o, MAPIFolder))
            If TypeOf o Is _Items Then Return New RDOItems(CType(o, _Items))
            Return o
        End Function

        Friend Shared Function Unwrap(o As Object) As Object
            If TypeOf o Is MessageItem Then Return CType(o, MessageItem).Target
            If TypeOf o Is RDOFolder Then Return CType(o, RDOFolder).Folder
            If TypeOf o Is RDOItems Then Return CType(o, RDOItems).Items
            Return o
        End Function

        Friend ReadOnly Property It As ItemBase
            Get
                If Target Is Nothing Then Throw New COMException("The Item property has not been set.")
                Return Target
            End Get
        End Property

        ' ---- the wrapped item's members that are not named here
        ' members of the wrapper itself are left to Visual Basic's own late binding
        Private Function Own(name As String) As Boolean
            Return [GetType]().GetMember(name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase).Length > 0
        End Function

        Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
            If Own(binder.Name) Then Return False
            result = Wrap(NewLateBinding.LateGet(It, Nothing, binder.Name, New Object() {}, Nothing, Nothing, Nothing))
            Return True
        End Function

        Public Overrides Function TryInvokeMember(binder As InvokeMemberBinder, args() As Object, ByRef result As Object) As Boolean
            If Own(binder.Name) Then Return False
            result = Wrap(NewLateBinding.LateGet(It, Nothing, binder.Name, args.Select(AddressOf Unwrap).ToArray(), Nothing, Nothing, Nothing))
            Return True
        End Function

        Public Overrides Function TrySetMember(binder As SetMemberBinder, value As Object) As Boolean
            If Own(binder.Name) Then Return False
            NewLateBinding.LateSet(It, Nothing, binder.Name, {Unwrap(value)}, Nothing, Nothing)
            Return True
        End Function

        ' ---- fields
        Protected Function G(<CallerMemberName> Optional name As String = "") As Object
            Return It.FieldValue(name)
        End Function

        Protected Sub S(value As Object, <CallerMemberName> Optional name As String = "")
            If It.GetType().GetProperty(name) IsNot Nothing Then It.SetField(name, value) Else It.SetProp(name, value)
        End Sub

        ' the field a MAPI property tag (or a tag from GetIDsFromNames), DASL name or field name stands for
        Friend Shared Function FieldOf(PropTag As Object, ByRef userFirst As Boolean) As String
            Dim name As String
            If TypeOf PropTag Is String Then
                name = CStr(PropTag)
            Else
                Dim tag = CInt(PropTag)
                If Not NamedTags.TryGetValue(tag And &HFFFF0000, name) Then name = "http://schemas.microsoft.com/mapi/proptag/0x" & tag.ToString("x8")
            End If
            userFirst = ItemFilter.IsNamed(name)
            Return ItemFilter.DaslName(name)
        End Function

        Public ReadOnly Property Fields As RDOFields
            Get
                Return New RDOFields(It)
            End Get
        End Property

        ' named properties get tags from &H8000 up, for this process
        Private Shared ReadOnly NamedTags As New Dictionary(Of Integer, String)

        Public Function GetIDsFromNames(GUID As String, ID As Object) As Integer
            Dim name = "http://schemas.microsoft.com/mapi/" & If(TypeOf ID Is String, "string/" & GUID & "/" & CStr(ID), "id/" & GUID & "/" & CInt(ID).ToString("x4") & "0000")
            SyncLock NamedTags
                Dim known = NamedTags.FirstOrDefault(Function(kv) kv.Value = name)
                If known.Value IsNot Nothing Then Return known.Key
                Dim tag = (&H8000 + NamedTags.Count) << 16
                NamedTags(tag) = name
                Return tag
            End SyncLock
        End Function

        Public ReadOnly Property EntryID As String
            Get
                Return It.EntryID
            End Get
        End Property

        Public Property Subject As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property Body As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property HTMLBody As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property BodyFormat As Integer
            Get
                Return CInt(If(G(), 1))
            End Get
            Set(v As Integer)
                S(v)
            End Set
        End Property

        Public Property MessageClass As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property SentOn As Date
            Get
                Return CDate(If(G(), ItemBase.NoDate))
            End Get
            Set(v As Date)
                S(v)
            End Set
        End Property

        Public Property ReceivedTime As Date
            Get
                Return CDate(If(G(), ItemBase.NoDate))
            End Get
            Set(v As Date)
                S(v)
            End Set
        End Property

        Public Property SenderName As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property SenderEmailAddress As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property SenderEmailType As String
            Get
                Return If(CStr(G()), "SMTP")
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property SentOnBehalfOfName As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property Sender As RDOAddressEntry
            Get
                Return New RDOAddressEntry(SenderName, SenderEmailAddress)
            End Get
            Set(v As RDOAddressEntry)
                SenderName = v.Name
                SenderEmailAddress = v.Address
                SenderEmailType = "SMTP"
            End Set
        End Property

        Public Property SentOnBehalfOf As RDOAddressEntry
            Get
                Return New RDOAddressEntry(SentOnBehalfOfName, CStr(It.GetProp("SentOnBehalfOfEmailAddress")))
            End Get
            Set(v As RDOAddressEntry)
                SentOnBehalfOfName = v.Name
                It.SetProp("SentOnBehalfOfEmailAddress", v.Address)
            End Set
        End Property

        Public Property Sensitivity As Integer
            Get
                Return CInt(If(G(), 0))
            End Get
            Set(v As Integer)
                S(v)
            End Set
        End Property

        Public Property [To] As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property FlagStatus As Integer
            Get
                Return CInt(If(G(), 0))
            End Get
            Set(v As Integer)
                S(v)
            End Set
        End Property

        Public Property FlagRequest As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property BillingInformation As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property UnRead As Boolean
            Get
                Return CBool(If(G(), False))
            End Get
            Set(v As Boolean)
                S(v)
            End Set
        End Property

        Public Property Importance As Integer
            Get
                Return CInt(If(G(), 1))
            End Get
            Set(v As Integer)
                S(v)
            End Set
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return It.Size
            End Get
        End Property

        Public ReadOnly Property Parent As RDOFolder
            Get
                Return New RDOFolder2(It.Folder)
            End Get
        End Property

        Public ReadOnly Property Attachments As RDOAttachments
            Get
                Return New RDOAttachments(It)
            End Get
        End Property

        Public ReadOnly Property Recipients As RDORecipients
            Get
                Return New RDORecipients(It)
            End Get
        End Property

        Public ReadOnly Property UserProperties As RDOUserProperties
            Get
                Return New RDOUserProperties(It)
            End Get
        End Property

        Public Sub Save()
            It.Save()
        End Sub

        Public Sub Delete(Optional DeleteFlags As Object = Nothing)
            It.Delete()
        End Sub

        Public Function Move(DestFolder As Object) As Object
            Return Wrap(It.Move(CType(Unwrap(DestFolder), MAPIFolder)))
        End Function

        Public Sub Display(Optional Modal As Object = False, Optional ParentWnd As Object = Nothing)
            It.Display(Modal)
        End Sub

        Public Sub Send()
            If TypeOf It Is MailItem Then CType(It, MailItem).Send() Else It.Save()
        End Sub

        ' to a folder: a saved copy there; to an item: this one's fields, user properties,
        ' recipients and attachments over that one's
        Public Function CopyTo(DestObj As Object) As Object
            Dim dest = Unwrap(DestObj)
            If TypeOf dest Is MAPIFolder Then
                ' MAPI copies straight into the folder: nothing is added to the source folder
                Dim c = ItemBase.FromXml(It.ToXml(), CType(dest, MAPIFolder))
                c.Props("EntryID") = MailStore.NewID()
                c.Props("CreationTime") = Date.Now
                c.Save()
                Return Wrap(c)
            End If
            Dim d = CType(dest, ItemBase)
            For Each kv In It.Props
                If kv.Key <> "EntryID" Then d.SetProp(kv.Key, kv.Value)
            Next
            For Each u In It.UserProps
                d.UserProperties.Add(u.Name, u.Type, False).Value = u.Value
            Next
            d.RecipientList.AddRange(It.RecipientList)
            d.AttachmentList.AddRange(It.AttachmentList)
            Return DestObj
        End Function

        ' olRFC822 (1024): a MIME message; other types as the Outlook item saves them
        Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
            If Type Is Nothing OrElse CInt(Type) <> rdoSaveAsType.olRFC822 Then
                It.SaveAs(Path, Type)
                Return
            End If
            Dim w As New Text.StringBuilder()
            Dim html = TypeOf It Is MessageItemBase AndAlso CType(It, MessageItemBase).BodyFormat = OlBodyFormat.olFormatHTML
            Dim hdr = Sub(n As String, v As String)
                          If v <> "" Then w.Append(n & ": " & v & vbCrLf)
                      End Sub
            hdr("From", If(SenderEmailAddress <> "", """" & SenderName & """ <" & SenderEmailAddress & ">", SenderName))
            For Each kind In {New With {.H = "To", .T = 1}, New With {.H = "Cc", .T = 2}}
                hdr(kind.H, String.Join(", ", It.RecipientList.Where(Function(r) r.Type = kind.T).Select(Function(r) """" & r.Name & """ <" & r.Address & ">")))
            Next
            hdr("Subject", Subject)
            Dim sent = If(SentOn = ItemBase.NoDate, ReceivedTime, SentOn)
            If sent <> ItemBase.NoDate Then hdr("Date", sent.ToString("ddd, dd MMM yyyy HH:mm:ss ", Globalization.CultureInfo.InvariantCulture) & sent.ToString("zzz").Replace(":", ""))
            hdr("MIME-Version", "1.0")
            Dim boundary = "----=_Part_" & It.EntryID
            Dim bodyPart = "Content-Type: " & If(html, "text/html", "text/plain") & "; charset=utf-8" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf &
                           Base64(Text.Encoding.UTF8.GetBytes(If(html, HTMLBody, Body))) & vbCrLf
            If It.AttachmentList.Count = 0 Then
                w.Append(bodyPart)
            Else
                w.Append("Content-Type: multipart/mixed; boundary=""" & boundary & """" & vbCrLf & vbCrLf & "--" & boundary & vbCrLf & bodyPart)
                For Each a In It.AttachmentList
                    w.Append("--" & boundary & vbCrLf & "Content-Type: application/octet-stream; name=""" & a.FileName & """" & vbCrLf &
                             "Content-Disposition: attachment; filename=""" & a.FileName & """" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf &
                             Base64(a.Data) & vbCrLf)
                Next
                w.Append("--" & boundary & "--" & vbCrLf)
            End If
            File.WriteAllText(Path, w.ToString())
        End Sub

        Private Shared Function Base64(data As Byte()) As String
            Return Convert.ToBase64String(data, Base64FormattingOptions.InsertLineBreaks)
        End Function
    End Class

    ' an item's MAPI properties by tag, DASL name or field name
    Public Class RDOFields
        Private ReadOnly _it As ItemBase

        Friend Sub New(it As ItemBase)
            _it = it
        End Sub

        Default Public Property Item(PropTag As Object) As Object
            Get
                Dim userFirst As Boolean
                Dim name = MessageItem.FieldOf(PropTag, userFirst)
                Return _it.FieldValue(name, userFirst OrElse (TypeOf PropTag Is String AndAlso Not CStr(PropTag).Contains(":")))
            End Get
            Set(value As Object)
                Dim userFirst As Boolean
                Dim name = MessageItem.FieldOf(PropTag, userFirst)
                ' a plain name (no DASL name) is a named property: a user property
                If TypeOf PropTag Is String AndAlso Not CStr(PropTag).Contains(":") Then userFirst = True
                If userFirst OrElse _it.GetType().GetProperty(name) IsNot Nothing OrElse _it.FindUser(name) IsNot Nothing Then _it.SetField(name, value, userFirst) Else _it.SetProp(name, value)
            End Set
        End Property
    End Class

    Public Class RDOMail
        Inherits MessageItem
    End Class

    Public Class RDOPostItem
        Inherits RDOMail
    End Class

    Public Class RDOContactItem
        Inherits RDOMail

        Public Property FirstName As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property LastName As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property

        Public Property CompanyName As String
            Get
                Return CStr(G())
            End Get
            Set(v As String)
                S(v)
            End Set
        End Property
    End Class

    Public Class RDOTaskItem
        Inherits RDOMail
    End Class

    Public Class RDOAppointmentItem
        Inherits RDOMail
    End Class

    ' Safe*Item: set Item to an Outlook item, then use it through the wrapper
    Public Class SafeItem
        Inherits MessageItem

        Public Property Item As Object
            Get
                Return Target
            End Get
            Set(value As Object)
                Target = CType(Unwrap(value), ItemBase)
            End Set
        End Property

        ' the Outlook item's own collections and sender, as Safe*Item hands them on
        Public Shadows ReadOnly Property Attachments As Object
            Get
                Return It.Attachments
            End Get
        End Property

        Public Shadows ReadOnly Property Recipients As Object
            Get
                Return NewLateBinding.LateGet(It, Nothing, "Recipients", New Object() {}, Nothing, Nothing, Nothing)
            End Get
        End Property

        Public Shadows ReadOnly Property Sender As Object
            Get
                Return NewLateBinding.LateGet(It, Nothing, "Sender", New Object() {}, Nothing, Nothing, Nothing)
            End Get
        End Property

        Public Sub Close(Optional SaveMode As Object = 1)
            It.Close(CType(CInt(SaveMode), OlInspectorClose))
        End Sub
    End Class

    <ComVisible(True), ProgId("Redemption.SafeMailItem")>
    Public Class SafeMailItem
        Inherits SafeItem
    End Class

    <ComVisible(True), ProgId("Redemption.SafePostItem")>
    Public Class SafePostItem
        Inherits SafeItem
    End Class

    <ComVisible(True), ProgId("Redemption.SafeContactItem")>
    Public Class SafeContactItem
        Inherits SafeItem
    End Class

    <ComVisible(True), ProgId("Redemption.SafeTaskItem")>
    Public Class SafeTaskItem
        Inherits SafeItem
    End Class

    <ComVisible(True), ProgId("Redemption.SafeAppointmentItem")>
    Public Class SafeAppointmentItem
        Inherits SafeItem
    End Class

    Public Class RDOUserProperties
        Implements IEnumerable
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _item.UserProps.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As UserProperty
            Get
                Return _item.UserProperties(Index)
            End Get
        End Property

        Public Function Find(Name As String) As UserProperty
            Return _item.FindUser(Name)
        End Function

        Public Function Add(Name As String, Type As Object, Optional AddToFolderFields As Object = True, Optional DisplayFormat As Object = Nothing) As UserProperty
            Return _item.UserProperties.Add(Name, CType(CInt(Type), OlUserPropertyType), AddToFolderFields)
        End Function

        ' the fields the item's folder defines for its items
        Public Sub AddDefaultFormProperties()
            For Each f As UserDefinedProperty In _item.Folder.UserDefinedProperties
                _item.UserProperties.Add(f.Name, f.Type, False)
            Next
        End Sub

        Public Sub Remove(Index As Object)
            _item.UserProps.Remove(Item(Index))
            _item.Dirty = True
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _item.UserProps.ToList().GetEnumerator()
        End Function
    End Class

    Public Class RDOAttachments
        Implements IEnumerable
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _item.AttachmentList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDOAttachment
            Get
                Return New RDOAttachment(_item.Attachments(Index))
            End Get
        End Property

        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As RDOAttachment
            Return New RDOAttachment(_item.Attachments.Add(MessageItem.Unwrap(Source), Type, Position, DisplayName))
        End Function

        Public Sub Remove(Index As Integer)
            _item.Attachments.Remove(Index)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _item.AttachmentList.Select(Function(a) New RDOAttachment(a)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class RDOAttachment
        Private ReadOnly _a As Attachment

        Friend Sub New(a As Attachment)
            _a = a
        End Sub

        Public ReadOnly Property FileName As String
            Get
                Return _a.FileName
            End Get
        End Property

        Public Property DisplayName As String
            Get
                Return _a.DisplayName
            End Get
            Set(value As String)
                _a.DisplayName = value
            End Set
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return _a.Size
            End Get
        End Property

        Public ReadOnly Property Type As Integer
            Get
                Return _a.Type
            End Get
        End Property

        Public Sub SaveAsFile(Path As String)
            _a.SaveAsFile(Path)
        End Sub

        Public Sub Delete()
            _a.Delete()
        End Sub
    End Class

    Public Class RDORecipients
        Implements IEnumerable
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        Private ReadOnly Property List As List(Of Recipient)
            Get
                Return _item.RecipientList.Where(Function(r) r.Type <> 4).ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As RDORecipient
            Get
                Return New RDORecipient(List(CInt(Index) - 1))
            End Get
        End Property

        Public Function Add(Name As String) As RDORecipient
            Return New RDORecipient(New Recipients(_item).Add(Name))
        End Function

        Public Function ResolveAll() As Boolean
            Return List.All(Function(r) r.Resolve())
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.Select(Function(r) New RDORecipient(r)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class RDORecipient
        Private ReadOnly _r As Recipient

        Friend Sub New(r As Recipient)
            _r = r
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _r.Name
            End Get
        End Property

        Public ReadOnly Property Address As String
            Get
                Return _r.Address
            End Get
        End Property

        Public ReadOnly Property Type As Integer
            Get
                Return _r.Type
            End Get
        End Property

        Public ReadOnly Property AddressEntry As RDOAddressEntry
            Get
                Return New RDOAddressEntry(_r.Name, _r.Address)
            End Get
        End Property

        Public ReadOnly Property Fields(PropTag As Object) As Object
            Get
                Return AddressEntry.Fields(PropTag)
            End Get
        End Property
    End Class
End Namespace
