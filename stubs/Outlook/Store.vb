' Stand-in for the Outlook mailbox: one store kept in an XML file (OUTLOOK_STORE, else
' %APPDATA%/Outlook/store.xml), loaded when an Application is made and written on each
' Save/Move/Delete, so that every process sees the same data.
Imports System.IO
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

    Friend Class MailStore
        Friend Shared ReadOnly Property PathName As String
            Get
                Dim p = Environment.GetEnvironmentVariable("OUTLOOK_STORE")
                If String.IsNullOrEmpty(p) Then
                    Dim appData = Environment.GetEnvironmentVariable("APPDATA")
                    If String.IsNullOrEmpty(appData) Then appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    p = System.IO.Path.Combine(appData, "Outlook", "store.xml")
                End If
                Return p
            End Get
        End Property

        Friend StoreID As String
        Friend DisplayName As String
        Friend Root As Folder
        Friend ReadOnly Session As [NameSpace]

        Friend Sub New(session As [NameSpace])
            Me.Session = session
            Load()
        End Sub

        Friend Sub Load()
            Dim file = PathName
            If IO.File.Exists(file) Then
                Dim doc = XDocument.Load(file)
                StoreID = CStr(doc.Root.Attribute("id"))
                DisplayName = If(CStr(doc.Root.Attribute("name")), "Personal Folders")
                Root = New Folder(Me, Nothing, DisplayName, "IPF.Note", 0, If(CStr(doc.Root.Attribute("root")), NewID()))
                ReadFolders(doc.Root, Root)
            Else
                StoreID = NewID()
                DisplayName = "Personal Folders"
                Root = New Folder(Me, Nothing, DisplayName, "IPF.Note", 0, NewID())
            End If
            ' the default folders every mailbox has
            For Each d In {New With {.N = "Deleted Items", .C = "IPF.Note", .K = 3}, New With {.N = "Outbox", .C = "IPF.Note", .K = 4},
                           New With {.N = "Sent Items", .C = "IPF.Note", .K = 5}, New With {.N = "Inbox", .C = "IPF.Note", .K = 6},
                           New With {.N = "Calendar", .C = "IPF.Appointment", .K = 9}, New With {.N = "Contacts", .C = "IPF.Contact", .K = 10},
                           New With {.N = "Journal", .C = "IPF.Journal", .K = 11}, New With {.N = "Notes", .C = "IPF.StickyNote", .K = 12},
                           New With {.N = "Tasks", .C = "IPF.Task", .K = 13}, New With {.N = "Drafts", .C = "IPF.Note", .K = 16}}
                If Root.SubFolders.Find(Function(f) f.DefaultKind = d.K) Is Nothing Then
                    Dim f = Root.SubFolders.Find(Function(x) String.Equals(x.Name, d.N, StringComparison.OrdinalIgnoreCase) AndAlso x.DefaultKind = 0)
                    If f Is Nothing Then Root.SubFolders.Add(New Folder(Me, Root, d.N, d.C, d.K, NewID())) Else f.DefaultKind = d.K
                End If
            Next
        End Sub

        Private Sub ReadFolders(x As XElement, parent As Folder)
            For Each fx In x.Elements("folder")
                Dim f As New Folder(Me, parent, CStr(fx.Attribute("name")), If(CStr(fx.Attribute("class")), "IPF.Note"),
                                    CInt(If(CStr(fx.Attribute("default")), "0")), If(CStr(fx.Attribute("id")), NewID()))
                parent.SubFolders.Add(f)
                For Each ix In fx.Elements("item")
                    f.ItemList.Add(ItemBase.FromXml(ix, f))
                Next
                ReadFolders(fx, f)
            Next
        End Sub

        Friend Sub Save()
            Dim doc = New XElement("store", New XAttribute("id", StoreID), New XAttribute("name", DisplayName), New XAttribute("root", Root.EntryID))
            WriteFolders(doc, Root)
            Dim file = PathName
            Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
            Dim tmp = file & "." & Process.GetCurrentProcess().Id & ".tmp"
            doc.Save(tmp)
            If IO.File.Exists(file) Then IO.File.Delete(file)
            IO.File.Move(tmp, file)
        End Sub

        Private Sub WriteFolders(x As XElement, parent As Folder)
            For Each f In parent.SubFolders
                Dim fx = New XElement("folder", New XAttribute("id", f.EntryID), New XAttribute("name", f.Name), New XAttribute("class", f.DefaultMessageClassName))
                If f.DefaultKind <> 0 Then fx.Add(New XAttribute("default", f.DefaultKind))
                For Each it In f.ItemList
                    fx.Add(it.ToXml())
                Next
                WriteFolders(fx, f)
                x.Add(fx)
            Next
        End Sub

        Friend Function AllFolders() As IEnumerable(Of Folder)
            Dim result As New List(Of Folder)
            Dim walk As Action(Of Folder) = Sub(f)
                                                result.Add(f)
                                                For Each s In f.SubFolders : walk(s) : Next
                                            End Sub
            walk(Root)
            Return result
        End Function

        Friend Function FindFolder(id As String) As Folder
            Return AllFolders().FirstOrDefault(Function(f) f.EntryID = id)
        End Function

        Friend Function FindItem(id As String) As ItemBase
            For Each f In AllFolders()
                Dim it = f.ItemList.Find(Function(i) i.EntryID = id)
                If it IsNot Nothing Then Return it
            Next
            Return Nothing
        End Function

        Friend Shared Function NewID() As String
            Return Guid.NewGuid().ToString("N").ToUpperInvariant() & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant()
        End Function
    End Class
End Namespace
