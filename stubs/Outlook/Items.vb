' Stand-in for Outlook's items: every item keeps its built-in fields in Props by name, its user
' properties, recipients and attachments; Save/Move/Delete write the mailbox file and raise the
' folder's ItemAdd/ItemChange/ItemRemove.
Imports System.IO
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

    Partial Public MustInherit Class ItemBase
        Friend Folder As MAPIFolder
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly UserProps As New List(Of UserProperty)
        Friend ReadOnly RecipientList As New List(Of Recipient)
        Friend ReadOnly AttachmentList As New List(Of Attachment)
        ' changed since last saved; SavedXml is what the file holds for it
        Friend Dirty As Boolean
        Friend SavedXml As XElement
        Friend Shared ReadOnly NoDate As New Date(4501, 1, 1)

        Protected Sub New(folder As MAPIFolder, messageClass As String)
            Me.Folder = folder
            Props("EntryID") = MailStore.NewID()
            Props("MessageClass") = messageClass
            Props("CreationTime") = Date.Now
            Props("Importance") = 1
            Dirty = True
        End Sub

        ' ---- the item kinds by message class / OlItemType
        Friend Shared Function KindOf(messageClass As String) As Integer
            Dim c = If(messageClass, "").ToUpperInvariant()
            For Each k In {New With {.P = "IPM.CONTACT", .K = 2}, New With {.P = "IPM.DISTLIST", .K = 7}, New With {.P = "IPM.TASK", .K = 3},
                           New With {.P = "IPM.APPOINTMENT", .K = 1}, New With {.P = "IPM.ACTIVITY", .K = 4}, New With {.P = "IPM.STICKYNOTE", .K = 5},
                           New With {.P = "IPM.POST", .K = 6}, New With {.P = "IPM.DOCUMENT", .K = 8}}
                If c = k.P OrElse c.StartsWith(k.P & ".") Then Return k.K
            Next
            Return 0
        End Function

        Friend Shared Function ClassOfKind(kind As Integer) As String
            Select Case kind
                Case 1 : Return "IPM.Appointment"
                Case 2 : Return "IPM.Contact"
                Case 3 : Return "IPM.Task"
                Case 4 : Return "IPM.Activity"
                Case 5 : Return "IPM.StickyNote"
                Case 6 : Return "IPM.Post"
                Case 7 : Return "IPM.DistList"
                Case 8 : Return "IPM.Document"
                Case Else : Return "IPM.Note"
            End Select
        End Function

        Friend Shared Function Create(messageClass As String, folder As MAPIFolder) As ItemBase
            Select Case KindOf(messageClass)
                Case 1 : Return New AppointmentItem(folder, messageClass)
                Case 2, 7 : Return New ContactItem(folder, messageClass)
                Case 3 : Return New TaskItem(folder, messageClass)
                Case 4 : Return New JournalItem(folder, messageClass)
                Case 5 : Return New NoteItem(folder, messageClass)
                Case 6 : Return New PostItem(folder, messageClass)
                Case 8 : Return New DocumentItem(folder, messageClass)
                Case Else : Return New MailItem(folder, messageClass)
            End Select
        End Function

        ' ---- fields
        Friend Function GetProp(name As String) As Object
            Dim v As Object = Nothing
            Props.TryGetValue(name, v)
            Return v
        End Function

        Friend Sub SetProp(name As String, value As Object)
            If value Is Nothing Then Props.Remove(name) Else Props(name) = value
            Dirty = True
        End Sub

        Protected Function Str(<CallerMemberName> Optional name As String = "") As String
            Return If(Convert.ToString(GetProp(name), CultureInfo.InvariantCulture), "")
        End Function

        Protected Function Dat(<CallerMemberName> Optional name As String = "") As Date
            Dim v = GetProp(name)
            Return If(v Is Nothing, NoDate, CDate(v))
        End Function

        Protected Function Int(<CallerMemberName> Optional name As String = "") As Integer
            Return CInt(If(GetProp(name), 0))
        End Function

        Protected Function Bool(<CallerMemberName> Optional name As String = "") As Boolean
            Return CBool(If(GetProp(name), False))
        End Function

        Protected Function Num(<CallerMemberName> Optional name As String = "") As Double
            Return CDbl(If(GetProp(name), 0.0))
        End Function

        Protected Sub Put(value As Object, <CallerMemberName> Optional name As String = "")
            SetProp(name, value)
        End Sub

        Private Shared ReadOnly Getters As New Dictionary(Of String, System.Reflection.PropertyInfo)

        ' the value a filter, a sort, a table column or a MAPI property name sees for a field:
        ' the item's own property of that name, else a user property
        Friend Function FieldValue(name As String, Optional userFirst As Boolean = False) As Object
            If userFirst Then
                Dim u = FindUser(name)
                If u IsNot Nothing Then Return u.Raw
            End If
            If name.Equals("Read", StringComparison.OrdinalIgnoreCase) Then Return Not UnRead
            If name.Equals("HasAttachment", StringComparison.OrdinalIgnoreCase) Then Return AttachmentList.Count > 0
            Dim key = [GetType]().Name & "|" & name
            Dim pi As System.Reflection.PropertyInfo = Nothing
            SyncLock Getters
                If Not Getters.TryGetValue(key, pi) Then
                    pi = [GetType]().GetProperty(name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
                    If pi IsNot Nothing AndAlso (pi.GetIndexParameters().Length > 0 OrElse Not IsScalar(pi.PropertyType)) Then pi = Nothing
                    Getters(key) = pi
                End If
            End SyncLock
            If pi IsNot Nothing Then
                Dim v = pi.GetValue(Me, Nothing)
                If TypeOf v Is [Enum] Then v = CInt(v)
                Return v
            End If
            Dim up = FindUser(name)
            If up IsNot Nothing Then Return up.Raw
            Return GetProp(name)
        End Function

        Private Shared Function IsScalar(t As Type) As Boolean
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Date) OrElse t Is GetType(Decimal)
        End Function

        ' sets a field by name as FieldValue reads it
        Friend Sub SetField(name As String, value As Object, Optional userFirst As Boolean = False)
            Dim u = FindUser(name)
            If u Is Nothing AndAlso Not userFirst Then
                Dim pi = [GetType]().GetProperty(name, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
                If pi IsNot Nothing AndAlso pi.CanWrite AndAlso pi.GetIndexParameters().Length = 0 Then
                    pi.SetValue(Me, If(pi.PropertyType.IsEnum, [Enum].ToObject(pi.PropertyType, value), Convert.ChangeType(value, pi.PropertyType, CultureInfo.InvariantCulture)), Nothing)
                    Return
                End If
                If pi IsNot Nothing OrElse Props.ContainsKey(name) Then
                    SetProp(name, value)
                    Return
                End If
            End If
            If u Is Nothing Then u = UserProperties.Add(name, TypeOfValue(value))
            u.Value = value
        End Sub

        Friend Shared Function TypeOfValue(v As Object) As OlUserPropertyType
            If TypeOf v Is Date Then Return OlUserPropertyType.olDateTime
            If TypeOf v Is Boolean Then Return OlUserPropertyType.olYesNo
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Long Then Return OlUserPropertyType.olInteger
            If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return OlUserPropertyType.olNumber
            Return OlUserPropertyType.olText
        End Function

        Friend Function FindUser(name As String) As UserProperty
            Return UserProps.Find(Function(u) String.Equals(u.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ' ---- members every kind has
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

        <Dynamic>
        Public ReadOnly Property Parent As <Dynamic> Object
            Get
                Return Folder
            End Get
        End Property

        Public ReadOnly Property [Class] As OlObjectClass
            Get
                Select Case KindOf(MessageClass)
                    Case 1 : Return OlObjectClass.olAppointment
                    Case 2 : Return OlObjectClass.olContact
                    Case 3 : Return OlObjectClass.olTask
                    Case 4 : Return OlObjectClass.olJournal
                    Case 5 : Return OlObjectClass.olNote
                    Case 6 : Return OlObjectClass.olPost
                    Case 8 : Return OlObjectClass.olDocument
                    Case Else : Return OlObjectClass.olMail
                End Select
            End Get
        End Property

        Public Overridable Property Body As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        ' the body as RTF: the plain body in an RTF frame (kept as given where set)
        Public Property RTFBody As Object
            Get
                Dim r = GetProp("RTFBody")
                If r IsNot Nothing Then Return System.Text.Encoding.UTF8.GetBytes(CStr(r))
                Dim esc = Body.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCrLf, "\par ").Replace(vbLf, "\par ")
                Return System.Text.Encoding.UTF8.GetBytes("{\rtf1\ansi " & esc & "}")
            End Get
            Set(v As Object)
                Dim rtf = If(TypeOf v Is Byte(), System.Text.Encoding.UTF8.GetString(CType(v, Byte())), CStr(v))
                SetProp("RTFBody", rtf)
                Dim plain = System.Text.RegularExpressions.Regex.Replace(rtf.Replace("\par ", vbCrLf).Replace("\par", vbCrLf), "\\[a-z]+-?\d* ?|[{}]", "")
                SetProp("Body", plain.Replace("\\", "\").Trim())
            End Set
        End Property

        Public ReadOnly Property Size As Integer
            Get
                Return If(SavedXml, ToXml()).ToString().Length
            End Get
        End Property

        Public ReadOnly Property Saved As Boolean
            Get
                Return Not Dirty
            End Get
        End Property

        Public ReadOnly Property ConversationTopic As String
            Get
                Return Subject
            End Get
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return New Attachments(Me)
            End Get
        End Property

        Public ReadOnly Property UserProperties As UserProperties
            Get
                Return New UserProperties(Me)
            End Get
        End Property

        Public ReadOnly Property ItemProperties As ItemProperties
            Get
                Return New ItemProperties(Me)
            End Get
        End Property

        Public ReadOnly Property PropertyAccessor As PropertyAccessor
            Get
                Return New PropertyAccessor(Me)
            End Get
        End Property

        Public ReadOnly Property FormDescription As FormDescription
            Get
                Return New FormDescription(Me)
            End Get
        End Property

        Public ReadOnly Property GetInspector As Inspector
            Get
                Return InspectorClass.For(Me)
            End Get
        End Property

        ' ---- saving, moving, deleting
        Public Sub Save()
            Dim isNew = Not Folder.ItemList.Contains(Me)
            Folder.Store.Commit(Sub()
                                    Props("LastModificationTime") = Date.Now
                                    If Not Folder.ItemList.Contains(Me) Then Folder.ItemList.Add(Me)
                                    Dirty = False
                                    SavedXml = ToXml()
                                End Sub)
            Folder.Raise(If(isNew, "add", "change"), Me)
        End Sub

        Public Function Move(DestFldr As MAPIFolder) As <Dynamic> Object
            Dim source = Folder
            Dim wasIn = source.ItemList.Contains(Me)
            Dim change = Sub()
                             source.ItemList.Remove(Me)
                             Folder = DestFldr
                             If Not DestFldr.ItemList.Contains(Me) Then DestFldr.ItemList.Add(Me)
                             Props("LastModificationTime") = Date.Now
                             Dirty = False
                             SavedXml = ToXml()
                         End Sub
            If source.Store Is DestFldr.Store Then
                source.Store.Commit(change)
            Else
                source.Store.Commit(Sub() source.ItemList.Remove(Me))
                DestFldr.Store.Commit(change)
            End If
            If wasIn Then source.Raise("remove", Me)
            DestFldr.Raise("add", Me)
            Return Me
        End Function

        ' to Deleted Items; from there (or where the store has none) for good
        Public Sub Delete()
            Dim bin = Folder.Store.DefaultFolder(OlDefaultFolders.olFolderDeletedItems)
            If Not Folder.ItemList.Contains(Me) Then Return
            If bin Is Nothing OrElse bin Is Folder Then
                Folder.Store.Commit(Sub() Folder.ItemList.Remove(Me))
                Folder.Raise("remove", Me)
            Else
                Move(bin)
            End If
        End Sub

        ' a saved copy in the same folder
        Public Function Copy() As <Dynamic> Object
            Dim c = ItemBase.FromXml(ToXml(), Folder)
            c.Props("EntryID") = MailStore.NewID()
            c.Props("CreationTime") = Date.Now
            c.Save()
            Return c
        End Function

        ' in another program while the Outlook host runs, a saved item shows in the host
        Public Sub Display(Optional Modal As Object = False)
            Dim m = CBool(If(TypeOf Modal Is Boolean, Modal, False))
            If Not m AndAlso Not Dirty AndAlso SavedXml IsNot Nothing AndAlso RunningOutlook.Show(EntryID) Then Return
            InspectorClass.For(Me).Show(m)
        End Sub

        Public Sub Close(SaveMode As OlInspectorClose)
            If SaveMode = OlInspectorClose.olSave Then
                Save()
            ElseIf SaveMode = OlInspectorClose.olDiscard AndAlso SavedXml IsNot Nothing Then
                ReadXml(SavedXml)
            End If
            InspectorClass.Forget(Me)
        End Sub

        ' olTXT: the body; olHTML: the HTML body; otherwise (.msg, .oft …) the item as the store
        ' keeps it, which CreateItemFromTemplate reads back
        Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
            Select Case If(Type Is Nothing, 3, CInt(Type))
                Case 0 : File.WriteAllText(Path, Body)
                Case 5 : File.WriteAllText(Path, CStr(FieldValue("HTMLBody")))
                Case Else : ToXml().Save(Path)
            End Select
        End Sub

        ' ---- the file form
        Friend Function ToXml() As XElement
            Dim x = New XElement("item", New XAttribute("kind", [GetType]().Name))
            For Each kv In Props
                If kv.Value Is Nothing Then Continue For
                x.Add(New XElement("p", New XAttribute("n", kv.Key), New XAttribute("t", kv.Value.GetType().Name), AsText(kv.Value)))
            Next
            For Each u In UserProps
                x.Add(New XElement("u", New XAttribute("n", u.Name), New XAttribute("t", CInt(u.Type)), AsText(u.Raw)))
            Next
            For Each r In RecipientList
                x.Add(New XElement("r", New XAttribute("n", r.Name), New XAttribute("a", r.Address), New XAttribute("t", r.Type)))
            Next
            For Each a In AttachmentList
                x.Add(New XElement("a", New XAttribute("n", a.FileName), New XAttribute("d", a.DisplayName), New XAttribute("t", CInt(a.Type)), Convert.ToBase64String(a.Data)))
            Next
            Return x
        End Function

        Friend Shared Function AsText(v As Object) As String
            If TypeOf v Is Date Then Return CDate(v).ToString("o")
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function IdOf(x As XElement) As String
            Return x.Elements("p").Where(Function(e) CStr(e.Attribute("n")) = "EntryID").Select(Function(e) e.Value).FirstOrDefault()
        End Function

        Friend Shared Function FromXml(x As XElement, folder As MAPIFolder) As ItemBase
            Dim kind = CStr(x.Attribute("kind"))
            Dim cls = x.Elements("p").Where(Function(e) CStr(e.Attribute("n")) = "MessageClass").Select(Function(e) e.Value).FirstOrDefault()
            ' the kind follows the message class, as when Outlook opens an item
            Dim it = Create(If(cls, "IPM." & kind.Replace("Item", "")), folder)
            Dim id = it.EntryID
            it.ReadXml(x)
            it.SavedXml = x
            ' an item written without an EntryID (by hand) gets one, kept from the next write on
            If it.GetProp("EntryID") Is Nothing Then
                it.Props("EntryID") = id
                it.SavedXml = it.ToXml()
            End If
            Return it
        End Function

        Friend Sub ReadXml(x As XElement)
            Props.Clear()
            For Each e In x.Elements("p")
                Props(CStr(e.Attribute("n"))) = Parse(e.Value, CStr(e.Attribute("t")))
            Next
            UserProps.Clear()
            For Each u In x.Elements("u")
                Dim up = New UserProperty(Me, CStr(u.Attribute("n")), CType(CInt(u.Attribute("t")), OlUserPropertyType))
                up.Raw = UserProperty.Coerce(up.Type, u.Value)
                UserProps.Add(up)
            Next
            RecipientList.Clear()
            For Each r In x.Elements("r")
                RecipientList.Add(New Recipient(Me, CStr(r.Attribute("n")), CStr(r.Attribute("a")), CInt(r.Attribute("t"))))
            Next
            AttachmentList.Clear()
            For Each a In x.Elements("a")
                AttachmentList.Add(New Attachment(Me, CStr(a.Attribute("n")), Convert.FromBase64String(a.Value), CStr(a.Attribute("d")), CInt(If(CStr(a.Attribute("t")), "1"))))
            Next
            Dirty = False
        End Sub

        Private Shared Function Parse(text As String, typeName As String) As Object
            Select Case typeName
                Case "DateTime" : Return Date.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
                Case "Int32" : Return Integer.Parse(text, CultureInfo.InvariantCulture)
                Case "Int64" : Return Long.Parse(text, CultureInfo.InvariantCulture)
                Case "Double" : Return Double.Parse(text, CultureInfo.InvariantCulture)
                Case "Decimal" : Return Decimal.Parse(text, CultureInfo.InvariantCulture)
                Case "Boolean" : Return Boolean.Parse(text)
                Case Else : Return text
            End Select
        End Function
    End Class

    Partial Public MustInherit Class MessageItemBase
        ' the HTML and plain bodies follow each other as in Outlook
        Public Overrides Property Body As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
                If GetProp("HTMLBody") IsNot Nothing Then SetProp("HTMLBody", "<html><body>" & Net.WebUtility.HtmlEncode(If(v, "")).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>") & "</body></html>")
            End Set
        End Property

        Public Property HTMLBody As String
            Get
                Dim h = GetProp("HTMLBody")
                If h IsNot Nothing Then Return CStr(h)
                Return "<html><body>" & Net.WebUtility.HtmlEncode(Body).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>") & "</body></html>"
            End Get
            Set(v As String)
                Put(v)
                Dim plain = System.Text.RegularExpressions.Regex.Replace(If(v, ""), "<(br|/p|/div|/tr)[^>]*>", vbCrLf, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                plain = System.Text.RegularExpressions.Regex.Replace(plain, "<head.*?</head>|<style.*?</style>|<[^>]+>", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Singleline)
                SetProp("Body", Net.WebUtility.HtmlDecode(plain).Trim())
            End Set
        End Property

        Public Property BodyFormat As OlBodyFormat
            Get
                If GetProp("BodyFormat") IsNot Nothing Then Return CType(Int(), OlBodyFormat)
                Return If(GetProp("HTMLBody") IsNot Nothing, OlBodyFormat.olFormatHTML, OlBodyFormat.olFormatPlain)
            End Get
            Set(v As OlBodyFormat)
                Put(CInt(v))
                If v = OlBodyFormat.olFormatHTML AndAlso GetProp("HTMLBody") Is Nothing Then SetProp("HTMLBody", HTMLBody)
                If v = OlBodyFormat.olFormatPlain Then Props.Remove("HTMLBody")
            End Set
        End Property

        Public ReadOnly Property Sender As AddressEntry
            Get
                Return New AddressEntry(SenderName, SenderEmailAddress, If(SenderEmailType = "", "SMTP", SenderEmailType))
            End Get
        End Property

        Public Sub MarkAsTask(MarkInterval As OlMarkInterval)
            SetProp("IsMarkedAsTask", MarkInterval <> OlMarkInterval.olMarkComplete)
            SetProp("FlagStatus", If(MarkInterval = OlMarkInterval.olMarkComplete, 1, 2))
            Dim due = Date.Today
            Select Case MarkInterval
                Case OlMarkInterval.olMarkTomorrow : due = Date.Today.AddDays(1)
                Case OlMarkInterval.olMarkThisWeek : due = Date.Today.AddDays(5 - Math.Min(5, Weekday(Date.Today, FirstDayOfWeek.Monday) - 1))
                Case OlMarkInterval.olMarkNextWeek : due = Date.Today.AddDays(7)
                Case OlMarkInterval.olMarkNoDate : due = NoDate
            End Select
            SetProp("TaskDueDate", due)
            SetProp("TaskStartDate", If(due = NoDate, NoDate, Date.Today))
        End Sub
    End Class

    Partial Public Class MailItem
        Public ReadOnly Property Recipients As Recipients
            Get
                Return New Recipients(Me)
            End Get
        End Property

        Public ReadOnly Property ReplyRecipients As Recipients
            Get
                Return New Recipients(Me, 4)
            End Get
        End Property

        Public Property [To] As String
            Get
                Return Recipients.Names(1)
            End Get
            Set(v As String)
                Recipients.SetNames(1, v)
            End Set
        End Property

        Public Property CC As String
            Get
                Return Recipients.Names(2)
            End Get
            Set(v As String)
                Recipients.SetNames(2, v)
            End Set
        End Property

        Public Property BCC As String
            Get
                Return Recipients.Names(3)
            End Get
            Set(v As String)
                Recipients.SetNames(3, v)
            End Set
        End Property

        ' nothing leaves the machine: the mail is stamped sent by the mailbox's user and filed in
        ' Sent Items after the Application's ItemSend
        Public Sub Send()
            Dim cancel = False
            ApplicationClass.Current.OnItemSend(Me, cancel)
            If cancel Then Return
            If RecipientList.Count = 0 Then Throw New COMException("Outlook does not recognize one or more names.")
            Dim user = Session.CurrentUser
            SetProp("SenderName", user.Name)
            SetProp("SenderEmailAddress", user.Address)
            SetProp("SenderEmailType", "SMTP")
            SetProp("SentOn", Date.Now)
            SetProp("Sent", True)
            Move(Folder.Store.DefaultFolder(OlDefaultFolders.olFolderSentMail))
        End Sub

    End Class

    Partial Public Class _PostItem
        ' posts the item to its folder
        Public Sub Post()
            SetProp("SentOn", Date.Now)
            If GetProp("ReceivedTime") Is Nothing Then SetProp("ReceivedTime", Date.Now)
            If SenderName = "" Then SetProp("SenderName", Session.CurrentUser.Name)
            Save()
        End Sub
    End Class

    Partial Public Class _ContactItem
        ' FullName is made of and split into the name parts
        Public Property FullName As String
            Get
                Dim f = String.Join(" ", {Title, FirstName, MiddleName, LastName, Suffix}.Where(Function(s) s <> ""))
                Return If(f = "", Str(), f)
            End Get
            Set(v As String)
                Dim parts = If(v, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                For Each k In {"Title", "FirstName", "MiddleName", "LastName", "Suffix"} : Props.Remove(k) : Next
                Put(v)
                If parts.Length = 1 Then SetProp("FirstName", parts(0))
                If parts.Length > 1 Then
                    SetProp("FirstName", parts(0))
                    SetProp("LastName", parts(parts.Length - 1))
                    If parts.Length > 2 Then SetProp("MiddleName", String.Join(" ", parts.Skip(1).Take(parts.Length - 2)))
                End If
            End Set
        End Property

        Public Property FileAs As String
            Get
                If GetProp("FileAs") IsNot Nothing Then Return Str()
                If LastName <> "" AndAlso FirstName <> "" Then Return LastName & ", " & FirstName
                Return If(FullName <> "", FullName, CompanyName)
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddress As String
            Get
                Return Address("Business")
            End Get
            Set(v As String)
                SetAddress("Business", v)
            End Set
        End Property

        Public Property HomeAddress As String
            Get
                Return Address("Home")
            End Get
            Set(v As String)
                SetAddress("Home", v)
            End Set
        End Property

        Public Property MailingAddress As String
            Get
                Return If(BusinessAddress <> "", BusinessAddress, HomeAddress)
            End Get
            Set(v As String)
                SetAddress("Business", v)
            End Set
        End Property

        Private Function Address(kind As String) As String
            Dim f = Function(n As String) CStr(If(GetProp(kind & "Address" & n), ""))
            Dim line2 = (f("City") & If(f("City") <> "" AndAlso f("State") <> "", ", ", "") & f("State") & "  " & f("PostalCode")).Trim()
            Return String.Join(vbCrLf, {f("Street"), line2, f("Country")}.Where(Function(s) s <> ""))
        End Function

        ' "street / city, state  zip / country" as Outlook's address box splits it
        Private Sub SetAddress(kind As String, v As String)
            Dim lines = If(v, "").Replace(vbCrLf, vbLf).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).ToList()
            Dim at = lines.FindLastIndex(Function(l) System.Text.RegularExpressions.Regex.IsMatch(l, ","))
            For Each part In {"Street", "City", "State", "PostalCode", "Country"} : Props.Remove(kind & "Address" & part) : Next
            If at < 0 Then
                SetProp(kind & "AddressStreet", String.Join(vbCrLf, lines))
                Return
            End If
            SetProp(kind & "AddressStreet", String.Join(vbCrLf, lines.Take(at)))
            Dim m = System.Text.RegularExpressions.Regex.Match(lines(at), "^(.*?),\s*(\S*)\s*(.*)$")
            SetProp(kind & "AddressCity", m.Groups(1).Value.Trim())
            SetProp(kind & "AddressState", m.Groups(2).Value.Trim())
            SetProp(kind & "AddressPostalCode", m.Groups(3).Value.Trim())
            If at + 1 < lines.Count Then SetProp(kind & "AddressCountry", lines(at + 1))
        End Sub
    End Class

    Partial Public Class TaskItem
        Public Property Complete As Boolean
            Get
                Return Status = OlTaskStatus.olTaskComplete
            End Get
            Set(v As Boolean)
                Status = If(v, OlTaskStatus.olTaskComplete, OlTaskStatus.olTaskNotStarted)
                PercentComplete = If(v, 100, 0)
                DateCompleted = If(v, Date.Today, NoDate)
            End Set
        End Property

        ' completes the task in the mailbox, as Outlook's Mark Complete does
        Public Sub MarkComplete()
            Complete = True
            Save()
        End Sub

        Public ReadOnly Property Recipients As Recipients
            Get
                Return New Recipients(Me)
            End Get
        End Property

        Public ReadOnly Property IsRecurring As Boolean
            Get
                Return GetProp("Recurrence.RecurrenceType") IsNot Nothing
            End Get
        End Property

        Public Function GetRecurrencePattern() As RecurrencePattern
            Return New RecurrencePattern(Me)
        End Function
    End Class

    Partial Public Class _AppointmentItem
        Public Property Duration As Integer
            Get
                If Start = NoDate OrElse [End] = NoDate Then Return 30
                Return CInt(([End] - Start).TotalMinutes)
            End Get
            Set(v As Integer)
                [End] = Start.AddMinutes(v)
            End Set
        End Property

        Public ReadOnly Property Recipients As Recipients
            Get
                Return New Recipients(Me)
            End Get
        End Property

        Public ReadOnly Property IsRecurring As Boolean
            Get
                Return GetProp("Recurrence.RecurrenceType") IsNot Nothing
            End Get
        End Property

        Public Function GetRecurrencePattern() As RecurrencePattern
            Return New RecurrencePattern(Me)
        End Function

        ' a meeting request: saved in the calendar, nothing leaves the machine
        Public Sub Send()
            MeetingStatus = OlMeetingStatus.olMeeting
            Save()
        End Sub
    End Class

    ' a task's or appointment's recurrence, kept in the item's fields
    Public Class RecurrencePattern
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        Private Function GetV(name As String, dflt As Object) As Object
            Return If(_item.GetProp("Recurrence." & name), dflt)
        End Function

        Public Property RecurrenceType As OlRecurrenceType
            Get
                Return CType(CInt(GetV("RecurrenceType", 0)), OlRecurrenceType)
            End Get
            Set(v As OlRecurrenceType)
                _item.SetProp("Recurrence.RecurrenceType", CInt(v))
            End Set
        End Property

        Public Property PatternStartDate As Date
            Get
                Return CDate(GetV("PatternStartDate", Date.Today))
            End Get
            Set(v As Date)
                _item.SetProp("Recurrence.PatternStartDate", v)
            End Set
        End Property

        Public Property NoEndDate As Boolean
            Get
                Return CBool(GetV("NoEndDate", True))
            End Get
            Set(v As Boolean)
                _item.SetProp("Recurrence.NoEndDate", v)
            End Set
        End Property
    End Class

    ' FormDescription.PublishForm: the form's message class is registered, nothing more
    Public Class FormDescription
        Private ReadOnly _item As ItemBase

        Friend Sub New(item As ItemBase)
            _item = item
        End Sub

        Public Property Name As String
        Public Property DisplayName As String

        Public ReadOnly Property MessageClass As String
            Get
                Return _item.MessageClass
            End Get
        End Property

        Public Sub PublishForm(Registry As OlFormRegistry, Optional Folder As Object = Nothing)
        End Sub
    End Class
End Namespace
