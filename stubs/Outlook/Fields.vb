' Stand-in for Outlook's item parts: UserProperties (typed by OlUserPropertyType, visible to
' filters), ItemProperties, PropertyAccessor (MAPI names mapped to fields), Attachments,
' Recipients and AddressEntry.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Class UserProperties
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

        ' by name (Nothing where neither the item nor its folder's fields have it) or 1-based index
        Default Public ReadOnly Property Item(Index As Object) As UserProperty
            Get
                If TypeOf Index Is String Then Return If(_item.FindUser(CStr(Index)), FolderField(CStr(Index)))
                Return _item.UserProps(CInt(Index) - 1)
            End Get
        End Property

        ' a field of the item's folder (the fields of the folder's forms) that the item has not stored
        ' yet: empty, and no change of the item
        Private Function FolderField(name As String) As UserProperty
            Dim f = If(_item.Folder Is Nothing, Nothing, _item.Folder.UserDefinedProperties.Find(name))
            If f Is Nothing Then Return Nothing
            Dim dirty = _item.Dirty
            FolderField = Add(f.Name, f.Type, False)
            _item.Dirty = dirty
        End Function

        ' as Item: a field of the item's form (its folder's fields) is found too
        Public Function Find(Name As String, Optional Custom As Object = True) As UserProperty
            Return If(_item.FindUser(Name), FolderField(Name))
        End Function

        ' a new property of the item (and, with AddToFolderFields, a field of its folder)
        Public Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = True, Optional DisplayFormat As Object = Nothing) As UserProperty
            Dim u = _item.FindUser(Name)
            If u Is Nothing Then
                u = New UserProperty(_item, Name, Type)
                u.Raw = UserProperty.Coerce(Type, Nothing)
                _item.UserProps.Add(u)
                _item.Dirty = True
            End If
            If AddToFolderFields IsNot Nothing AndAlso CBool(AddToFolderFields) AndAlso _item.Folder IsNot Nothing Then _item.Folder.UserDefinedProperties.Add(Name, Type)
            Return u
        End Function

        Public Sub Remove(Index As Integer)
            _item.UserProps.RemoveAt(Index - 1)
            _item.Dirty = True
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _item.UserProps.ToList().GetEnumerator()
        End Function
    End Class

    Public Class UserProperty
        Private ReadOnly _item As ItemBase
        Friend Raw As Object

        Friend Sub New(item As ItemBase, name As String, type As OlUserPropertyType)
            _item = item
            Me.Name = name
            Me.Type = type
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As OlUserPropertyType

        <Dynamic>
        Public Property Value As <Dynamic> Object
            Get
                ' a keywords field reads as the array of its entries
                If Type = OlUserPropertyType.olKeywords AndAlso CStr(Raw) <> "" Then Return CStr(Raw).Split({", "}, StringSplitOptions.None)
                Return Raw
            End Get
            Set(v As Object)
                If TypeOf v Is Array Then v = String.Join(", ", CType(v, Array).Cast(Of Object)())
                Raw = Coerce(Type, v)
                _item.Dirty = True
            End Set
        End Property

        Public Sub Delete()
            _item.UserProps.Remove(Me)
            _item.Dirty = True
        End Sub

        ' a value in the property's type; "" or Nothing is the type's empty value
        Friend Shared Function Coerce(type As OlUserPropertyType, v As Object) As Object
            Dim empty = v Is Nothing OrElse TypeOf v Is DBNull OrElse (TypeOf v Is String AndAlso CStr(v) = "")
            Try
                Select Case type
                    Case OlUserPropertyType.olNumber, OlUserPropertyType.olCurrency, OlUserPropertyType.olPercent, OlUserPropertyType.olDuration
                        Return If(empty, 0.0, If(TypeOf v Is String, Double.Parse(CStr(v), NumberStyles.Any, CultureInfo.CurrentCulture), Convert.ToDouble(v, CultureInfo.InvariantCulture)))
                    Case OlUserPropertyType.olInteger
                        Return If(empty, 0, CInt(v))
                    Case OlUserPropertyType.olDateTime
                        If empty Then Return ItemBase.NoDate
                        If TypeOf v Is String Then
                            Dim d As Date
                            If Date.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, d) Then Return d
                        End If
                        Return CDate(v)
                    Case OlUserPropertyType.olYesNo
                        Return If(empty, False, CBool(v))
                    Case Else
                        Return If(empty, "", Convert.ToString(v, CultureInfo.CurrentCulture))
                End Select
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Throw New COMException("Type mismatch: cannot coerce parameter value. Outlook cannot translate your string.")
            End Try
        End Function
    End Class

    Public Class ItemProperties
        Implements IEnumerable
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _item.Props.Count + _item.UserProps.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As ItemProperty
            Get
                If TypeOf Index Is String Then Return New ItemProperty(_item, CStr(Index))
                Dim names = _item.Props.Keys.Concat(_item.UserProps.Select(Function(u) u.Name)).ToList()
                Return New ItemProperty(_item, names(CInt(Index) - 1))
            End Get
        End Property

        Public Function Add(Name As String, Type As OlUserPropertyType, Optional AddToFolderFields As Object = False, Optional DisplayFormat As Object = Nothing) As ItemProperty
            _item.UserProperties.Add(Name, Type, AddToFolderFields)
            Return New ItemProperty(_item, Name)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _item.Props.Keys.Concat(_item.UserProps.Select(Function(u) u.Name)).Select(Function(n) New ItemProperty(_item, n)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class ItemProperty
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase, name As String)
            _item = item
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        <Dynamic>
        Public Property Value As <Dynamic> Object
            Get
                Return _item.FieldValue(Name)
            End Get
            Set(v As Object)
                _item.SetField(Name, v)
            End Set
        End Property
    End Class

    ' MAPI property names (proptags, named properties, urn:schemas, DAV:) read and written as the
    ' item's fields; named properties in the public strings set are its user properties
    Public Class PropertyAccessor
        Private ReadOnly _item As ItemBase
        Private ReadOnly _entry As AddressEntry

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        ' a recipient's: its address entry's properties
        Friend Sub New(entry As AddressEntry)
            _entry = entry
        End Sub

        Public Function GetProperty(SchemaName As String) As Object
            If _entry IsNot Nothing Then Return _entry.GetProperty(SchemaName)
            Dim name = ItemFilter.DaslName(SchemaName)
            Dim v = _item.FieldValue(name, ItemFilter.IsNamed(SchemaName))
            If v Is Nothing Then Throw New COMException("The property """ & SchemaName & """ is unknown or cannot be found.")
            Return v
        End Function

        Public Sub SetProperty(SchemaName As String, Value As Object)
            _item.SetField(ItemFilter.DaslName(SchemaName), Value, ItemFilter.IsNamed(SchemaName))
        End Sub
    End Class

    Public Class Attachments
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

        Default Public ReadOnly Property Item(Index As Object) As Attachment
            Get
                If TypeOf Index Is String Then Return _item.AttachmentList.Find(Function(a) String.Equals(a.FileName, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _item.AttachmentList(CInt(Index) - 1)
            End Get
        End Property

        ' a file (by path) or another item (embedded, or as a link where Type is olByReference)
        Public Function Add(Source As Object, Optional Type As Object = Nothing, Optional Position As Object = Nothing, Optional DisplayName As Object = Nothing) As Attachment
            Dim a As Attachment
            If TypeOf Source Is ItemBase Then
                Dim it = CType(Source, ItemBase)
                Dim name = If(it.Subject = "", "Untitled", it.Subject) & ".msg"
                a = New Attachment(_item, name, System.Text.Encoding.UTF8.GetBytes(it.ToXml().ToString()), If(DisplayName, it.Subject), 5)
            Else
                Dim path = CStr(Source)
                If Not File.Exists(path) Then Throw New COMException("Cannot find this file. Verify the path and file name are correct.")
                a = New Attachment(_item, IO.Path.GetFileName(path), File.ReadAllBytes(path), If(DisplayName, IO.Path.GetFileName(path)), If(Type Is Nothing, 1, CInt(Type)))
            End If
            If DisplayName IsNot Nothing AndAlso CStr(DisplayName) <> "" Then a.DisplayName = CStr(DisplayName)
            _item.AttachmentList.Add(a)
            _item.Dirty = True
            Return a
        End Function

        Public Sub Remove(Index As Integer)
            _item.AttachmentList.RemoveAt(Index - 1)
            _item.Dirty = True
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _item.AttachmentList.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly _item As ItemBase
        Friend ReadOnly Data As Byte()

        Friend Sub New(item As ItemBase, fileName As String, data As Byte(), displayName As String, type As Integer)
            _item = item
            Me.FileName = fileName
            Me.Data = data
            Me.DisplayName = If(displayName, fileName)
            Me.Type = CType(type, OlAttachmentType)
        End Sub

        Public ReadOnly Property FileName As String
        Public Property DisplayName As String
        Public ReadOnly Property Type As OlAttachmentType

        <Dynamic>
        Public ReadOnly Property Parent As <Dynamic> Object
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return Data.Length
            End Get
        End Property

        Public Sub SaveAsFile(Path As String)
            File.WriteAllBytes(Path, Data)
        End Sub

        Public Sub Delete()
            _item.AttachmentList.Remove(Me)
            _item.Dirty = True
        End Sub
    End Class

    ' the recipients of a mail, task or meeting (To = 1, CC = 2, BCC = 3; ReplyRecipients 4)
    Public Class Recipients
        Implements IEnumerable
        Private ReadOnly _item As ItemBase
        Private ReadOnly _kind As Integer

        Friend Sub New(item As ItemBase, Optional kind As Integer = 0)
            _item = item
            _kind = kind
        End Sub

        Private ReadOnly Property List As List(Of Recipient)
            Get
                Return _item.RecipientList.Where(Function(r) If(_kind = 4, r.Type = 4, r.Type <> 4)).ToList()
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Recipient
            Get
                If TypeOf Index Is String Then Return List.Find(Function(r) String.Equals(r.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return List(CInt(Index) - 1)
            End Get
        End Property

        ' a name or address; a name is looked up among the contacts for its address
        Public Function Add(Name As String) As Recipient
            Dim r = New Recipient(_item, Name, Nothing, If(_kind = 4, 4, 1))
            _item.RecipientList.Add(r)
            _item.Dirty = True
            Return r
        End Function

        Public Sub Remove(Index As Integer)
            _item.RecipientList.Remove(List(Index - 1))
            _item.Dirty = True
        End Sub

        Public Function ResolveAll() As Boolean
            Return List.All(Function(r) r.Resolve())
        End Function

        Friend Function Names(type As Integer) As String
            Return String.Join("; ", _item.RecipientList.Where(Function(r) r.Type = type).Select(Function(r) r.Name))
        End Function

        Friend Sub SetNames(type As Integer, text As String)
            _item.RecipientList.RemoveAll(Function(r) r.Type = type)
            For Each n In If(text, "").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If n.Trim() <> "" Then _item.RecipientList.Add(New Recipient(_item, n.Trim(), Nothing, type))
            Next
            _item.Dirty = True
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Recipient
        Private ReadOnly _item As ItemBase
        Private _address As String

        Friend Sub New(item As ItemBase, name As String, address As String, type As Integer)
            _item = item
            Me.Name = name
            _address = address
            Me.Type = type
        End Sub

        Public ReadOnly Property Name As String
        Public Property Type As Integer

        Public ReadOnly Property Address As String
            Get
                If String.IsNullOrEmpty(_address) Then Resolve()
                Return If(_address, "")
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return "SMTP:" & Address & "|" & Name
            End Get
        End Property

        Public ReadOnly Property AddressEntry As AddressEntry
            Get
                Return New AddressEntry(Name, Address, "SMTP")
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(AddressEntry)
            End Get
        End Property

        ' an address as given, else the e-mail address of the contact of that name
        Public Function Resolve() As Boolean
            If Not String.IsNullOrEmpty(_address) Then Return True
            If Name.Contains("@") Then
                _address = Name.Trim("<"c, ">"c, " "c)
                Return True
            End If
            For Each s In MailStore.Stores.ToList()
                For Each f In s.AllFolders()
                    For Each c In f.ItemList.OfType(Of ContactItem)()
                        If c.Email1Address <> "" AndAlso (String.Equals(c.FullName, Name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(c.Email1DisplayName, Name, StringComparison.OrdinalIgnoreCase)) Then
                            _address = c.Email1Address
                            Return True
                        End If
                    Next
                Next
            Next
            Return False
        End Function

        Public Sub Delete()
            _item.RecipientList.Remove(Me)
        End Sub
    End Class

    ' an address (SMTP here: no Exchange user behind it)
    Public Class AddressEntry
        Friend Sub New(name As String, address As String, type As String)
            Me.Name = name
            Me.Address = address
            Me.Type = type
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Address As String
        Public ReadOnly Property Type As String

        Public ReadOnly Property ID As String
            Get
                Return "SMTP:" & Address & "|" & Name
            End Get
        End Property

        Public Function GetExchangeUser() As ExchangeUser
            Return If(Type = "EX", New ExchangeUser(Me), Nothing)
        End Function

        ' PR_ADDRTYPE, PR_EMAIL_ADDRESS, PR_SMTP_ADDRESS, PR_DISPLAY_NAME
        Public Function GetProperty(SchemaName As String) As Object
            Select Case SchemaName.ToLowerInvariant().Substring(SchemaName.Length - 8, 4)
                Case "3002" : Return Type
                Case "3003", "39fe" : Return Address
                Case "3001" : Return Name
            End Select
            Throw New COMException("The property """ & SchemaName & """ is unknown or cannot be found.")
        End Function
    End Class

    Public Class ExchangeUser
        Private ReadOnly _entry As AddressEntry

        Friend Sub New(entry As AddressEntry)
            _entry = entry
        End Sub

        Public ReadOnly Property PrimarySmtpAddress As String
            Get
                Return _entry.Address
            End Get
        End Property
    End Class
End Namespace
