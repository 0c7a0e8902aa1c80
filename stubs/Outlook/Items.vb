' Stand-in for Outlook's item kinds: every item keeps its built-in properties by name, its user
' properties and its attachments, and is written to the mailbox file on Save.
Imports System.IO
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

    Public MustInherit Class ItemBase
        Friend Folder As MAPIFolder
        Friend ReadOnly Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly AttachmentList As New List(Of Attachment)

        Protected Sub New(folder As MAPIFolder, messageClass As String)
            Me.Folder = folder
            Props("EntryID") = MailStore.NewID()
            Props("MessageClass") = messageClass
            Props("CreationTime") = Date.Now
        End Sub

        Friend Function GetProp(name As String) As Object
            Dim v As Object = Nothing
            Props.TryGetValue(name, v)
            Return v
        End Function

        ' the value a filter sees for a field name
        Friend Overridable Function FieldValue(name As String) As Object
            Return GetProp(name)
        End Function

        Friend Function GetText(name As String) As String
            Return If(CStr(GetProp(name)), "")
        End Function

        Public ReadOnly Property EntryID As String
            Get
                Return GetText("EntryID")
            End Get
        End Property

        Public Property Subject As String
            Get
                Return GetText("Subject")
            End Get
            Set(value As String)
                Props("Subject") = value
            End Set
        End Property

        Public Property MessageClass As String
            Get
                Return GetText("MessageClass")
            End Get
            Set(value As String)
                Props("MessageClass") = value
            End Set
        End Property

        Public ReadOnly Property Attachments As Attachments
            Get
                Return New Attachments(Me)
            End Get
        End Property

        Public Sub Save()
            Props("LastModificationTime") = Date.Now
            Folder.Store.Save()
        End Sub

        Friend Function ToXml() As XElement
            Dim x = New XElement("item", New XAttribute("kind", [GetType]().Name))
            For Each kv In Props
                If kv.Value Is Nothing Then Continue For
                Dim v = If(TypeOf kv.Value Is Date, CDate(kv.Value).ToString("o"), Convert.ToString(kv.Value, Globalization.CultureInfo.InvariantCulture))
                x.Add(New XElement("p", New XAttribute("n", kv.Key), New XAttribute("t", kv.Value.GetType().Name), v))
            Next
            For Each a In AttachmentList
                x.Add(New XElement("a", New XAttribute("n", a.FileName), Convert.ToBase64String(a.Data)))
            Next
            Return x
        End Function

        Friend Shared Function FromXml(x As XElement, folder As MAPIFolder) As ItemBase
            Dim it As ItemBase = Nothing
            Select Case CStr(x.Attribute("kind"))
                Case "DocumentItem" : it = New DocumentItem(folder)
            End Select
            If it Is Nothing Then Throw New InvalidDataException("Unknown item kind " & CStr(x.Attribute("kind")))
            For Each p In x.Elements("p")
                Dim t = Type.GetType("System." & CStr(p.Attribute("t")))
                it.Props(CStr(p.Attribute("n"))) = If(t Is Nothing, p.Value, Convert.ChangeType(If(t Is GetType(Date), CObj(Date.Parse(p.Value, Nothing, Globalization.DateTimeStyles.RoundtripKind)), p.Value), t, Globalization.CultureInfo.InvariantCulture))
            Next
            For Each a In x.Elements("a")
                it.AttachmentList.Add(New Attachment(it, CStr(a.Attribute("n")), Convert.FromBase64String(a.Value)))
            Next
            Return it
        End Function
    End Class

    Public Class DocumentItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder)
            MyBase.New(folder, "IPM.Document")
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

        Public Function Item(Index As Object) As Attachment
            Return _item.AttachmentList(CInt(Index) - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _item.AttachmentList.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Attachment
        Friend ReadOnly Data As Byte()

        Friend Sub New(item As ItemBase, fileName As String, data As Byte())
            Me.FileName = fileName
            Me.Data = data
        End Sub

        Public ReadOnly Property FileName As String

        Public Sub SaveAsFile(Path As String)
            File.WriteAllBytes(Path, Data)
        End Sub
    End Class
End Namespace
