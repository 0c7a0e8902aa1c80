' Stand-in for the Outlook mailbox: one store kept in an XML file (OUTLOOK_STORE, else
' %APPDATA%/Outlook/store.xml), loaded when an Application is made and written on each
' Save/Move/Delete, so that every process sees the same data. Before each write and on each
' folder/item lookup it takes in what another process wrote meanwhile (items with unsaved
' changes here keep them). Stores added by NameSpace.AddStore are files of the same form.
Imports System.IO
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Outlook

    Friend Class MailStore
        Friend Shared ReadOnly Stores As New List(Of MailStore)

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

        ' the mailbox of this process (made on first use)
        Friend Shared ReadOnly Property Main As MailStore
            Get
                SyncLock Stores
                    If Stores.Count = 0 Then Stores.Add(New MailStore(PathName, Nothing))
                    Return Stores(0)
                End SyncLock
            End Get
        End Property

        Friend Shared Function FindStore(id As String) As MailStore
            Return Stores.FirstOrDefault(Function(s) s.StoreID = id)
        End Function

        Friend ReadOnly FilePath As String
        Friend StoreID As String
        Friend DisplayName As String
        Friend Root As Folder
        Friend Version As Integer
        ' the mailbox's user as the file names it ("user", "address"), else Nothing
        Friend UserName As String
        Friend UserAddress As String
        Private _stamp As String = ""

        Friend Sub New(file As String, displayName As String)
            FilePath = file
            If IO.File.Exists(file) Then
                Sync()
            Else
                StoreID = MailStore.NewID()
                Me.DisplayName = If(displayName, "Personal Folders")
                Root = New Folder(Me, Nothing, Me.DisplayName, "IPF.Note", 0, "R" & StoreID.Substring(1))
            End If
            ' the default folders every mailbox has (fixed EntryIDs per store)
            For Each d In {New With {.N = "Deleted Items", .C = "IPF.Note", .K = 3}, New With {.N = "Outbox", .C = "IPF.Note", .K = 4},
                           New With {.N = "Sent Items", .C = "IPF.Note", .K = 5}, New With {.N = "Inbox", .C = "IPF.Note", .K = 6},
                           New With {.N = "Calendar", .C = "IPF.Appointment", .K = 9}, New With {.N = "Contacts", .C = "IPF.Contact", .K = 10},
                           New With {.N = "Journal", .C = "IPF.Journal", .K = 11}, New With {.N = "Notes", .C = "IPF.StickyNote", .K = 12},
                           New With {.N = "Tasks", .C = "IPF.Task", .K = 13}, New With {.N = "Drafts", .C = "IPF.Note", .K = 16}}
                If Root.SubFolders.Find(Function(f) f.DefaultKind = d.K) Is Nothing Then
                    Dim f = Root.SubFolders.Find(Function(x) String.Equals(x.Name, d.N, StringComparison.OrdinalIgnoreCase) AndAlso x.DefaultKind = 0)
                    If f Is Nothing Then Root.SubFolders.Add(New Folder(Me, Root, d.N, d.C, d.K, "D" & d.K.ToString("00") & StoreID.Substring(3))) Else f.DefaultKind = d.K
                End If
            Next
            If Not IO.File.Exists(file) Then Write()
        End Sub

        Private Shared Function StampOf(file As String) As String
            Dim fi As New FileInfo(file)
            If Not fi.Exists Then Return ""
            Return fi.LastWriteTimeUtc.Ticks & ":" & fi.Length
        End Function

        ' takes in the file where another process changed it
        Friend Sub Sync()
            Dim st = StampOf(FilePath)
            If st = "" OrElse st = _stamp Then Return
            Dim doc As XDocument = Nothing
            For attempt = 1 To 20
                Try
                    Using r = Xml.XmlReader.Create(FilePath, New Xml.XmlReaderSettings With {.CheckCharacters = False})
                        doc = XDocument.Load(r)
                    End Using
                    Exit For
                Catch ex As IOException
                    Threading.Thread.Sleep(50)
                End Try
            Next
            If doc Is Nothing Then Return
            StoreID = CStr(doc.Root.Attribute("id"))
            DisplayName = If(CStr(doc.Root.Attribute("name")), "Personal Folders")
            UserName = CStr(doc.Root.Attribute("user"))
            UserAddress = CStr(doc.Root.Attribute("address"))
            If Root Is Nothing Then Root = New Folder(Me, Nothing, DisplayName, "IPF.Note", 0, If(CStr(doc.Root.Attribute("root")), "R" & StoreID.Substring(1)))
            Root.Name = DisplayName
            Dim mem As New Dictionary(Of String, ItemBase)
            For Each f In AllFolders()
                For Each it In f.ItemList : mem(it.EntryID) = it : Next
            Next
            MergeItems(doc.Root, Root, mem)
            MergeFolders(doc.Root, Root, mem)
            _stamp = st
            Version += 1
        End Sub

        Private Sub MergeFolders(x As XElement, parent As Folder, mem As Dictionary(Of String, ItemBase))
            Dim seen As New HashSet(Of String)
            For Each fx In x.Elements("folder")
                Dim id = CStr(fx.Attribute("id"))
                seen.Add(id)
                Dim f = parent.SubFolders.Find(Function(s) s.EntryID = id)
                If f Is Nothing Then
                    f = New Folder(Me, parent, "", "IPF.Note", 0, id)
                    parent.SubFolders.Add(f)
                End If
                f.Name = CStr(fx.Attribute("name"))
                f.DefaultMessageClassName = If(CStr(fx.Attribute("class")), "IPF.Note")
                f.DefaultKind = CInt(If(CStr(fx.Attribute("default")), "0"))
                f.FolderDescription = If(CStr(fx.Attribute("desc")), "")
                f.UserFields.Clear()
                For Each ux In fx.Elements("field")
                    f.UserFields.Add(New UserDefinedProperty(f, CStr(ux.Attribute("n")), CType(CInt(ux.Attribute("t")), OlUserPropertyType)))
                Next
                MergeItems(fx, f, mem)
                MergeFolders(fx, f, mem)
            Next
            parent.SubFolders.RemoveAll(Function(s) Not seen.Contains(s.EntryID) AndAlso s.DefaultKind = 0)
        End Sub

        ' the folder's items as the file has them, keeping the ones with unsaved changes
        Private Sub MergeItems(fx As XElement, f As Folder, mem As Dictionary(Of String, ItemBase))
            Dim list As New List(Of ItemBase)
            For Each ix In fx.Elements("item")
                Dim it As ItemBase = Nothing
                If mem.TryGetValue(If(ItemBase.IdOf(ix), ""), it) Then
                    If it.Dirty Then
                        If it.Folder Is f Then list.Add(it)
                        Continue For
                    End If
                    it.ReadXml(ix)
                    it.Folder = f
                Else
                    it = ItemBase.FromXml(ix, f)
                End If
                list.Add(it)
            Next
            For Each it In f.ItemList
                If it.Dirty AndAlso Not list.Contains(it) AndAlso it.Folder Is f Then list.Add(it)
            Next
            f.ItemList.Clear()
            f.ItemList.AddRange(list)
        End Sub

        ' takes in other processes' changes, makes one change here and writes the file
        Friend Sub Commit(change As Action)
            SyncLock Me
                Sync()
                change()
                Write()
            End SyncLock
        End Sub

        Private Sub Write()
            Dim doc = New XElement("store", New XAttribute("id", StoreID), New XAttribute("name", DisplayName), New XAttribute("root", Root.EntryID))
            If UserName IsNot Nothing Then doc.Add(New XAttribute("user", UserName))
            If UserAddress IsNot Nothing Then doc.Add(New XAttribute("address", UserAddress))
            WriteFolders(doc, Root)
            Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(FilePath)))
            Dim tmp = FilePath & "." & Process.GetCurrentProcess().Id & ".tmp"
            ' control characters and CR of a text are kept, as character references
            Using w = Xml.XmlWriter.Create(tmp, New Xml.XmlWriterSettings With {.CheckCharacters = False, .Indent = True, .NewLineHandling = Xml.NewLineHandling.Entitize})
                doc.Save(w)
            End Using
            If IO.File.Exists(FilePath) Then IO.File.Delete(FilePath)
            IO.File.Move(tmp, FilePath)
            _stamp = StampOf(FilePath)
            Version += 1
        End Sub

        Private Sub WriteFolders(x As XElement, parent As Folder)
            If parent Is Root Then WriteItems(x, Root)
            For Each f In parent.SubFolders
                Dim fx = New XElement("folder", New XAttribute("id", f.EntryID), New XAttribute("name", f.Name), New XAttribute("class", f.DefaultMessageClassName))
                If f.DefaultKind <> 0 Then fx.Add(New XAttribute("default", f.DefaultKind))
                If f.FolderDescription <> "" Then fx.Add(New XAttribute("desc", f.FolderDescription))
                For Each u In f.UserFields
                    fx.Add(New XElement("field", New XAttribute("n", u.Name), New XAttribute("t", CInt(u.Type))))
                Next
                WriteItems(fx, f)
                WriteFolders(fx, f)
                x.Add(fx)
            Next
        End Sub

        Private Shared Sub WriteItems(x As XElement, f As Folder)
            For Each it In f.ItemList
                If it.SavedXml IsNot Nothing Then x.Add(New XElement(it.SavedXml))
            Next
        End Sub

        Friend Function AllFolders() As List(Of Folder)
            Dim result As New List(Of Folder)
            Dim walk As Action(Of Folder) = Sub(f)
                                                result.Add(f)
                                                For Each s In f.SubFolders : walk(s) : Next
                                            End Sub
            If Root IsNot Nothing Then walk(Root)
            Return result
        End Function

        Friend Shared Function FindFolder(id As String) As Folder
            Dim first = Main
            For Each s In Stores.ToList()
                s.Sync()
                Dim f = s.AllFolders().FirstOrDefault(Function(x) String.Equals(x.EntryID, id, StringComparison.OrdinalIgnoreCase))
                If f IsNot Nothing Then Return f
            Next
            Return Nothing
        End Function

        Friend Shared Function FindItem(id As String) As ItemBase
            Dim first = Main
            For Each s In Stores.ToList()
                s.Sync()
                For Each f In s.AllFolders()
                    Dim it = f.ItemList.Find(Function(i) String.Equals(i.EntryID, id, StringComparison.OrdinalIgnoreCase))
                    If it IsNot Nothing Then Return it
                Next
            Next
            Return Nothing
        End Function

        Friend Function DefaultFolder(kind As Integer) As Folder
            Sync()
            Return Root.SubFolders.Find(Function(f) f.DefaultKind = kind)
        End Function

        Friend Shared Function NewID() As String
            Return "0000" & Guid.NewGuid().ToString("N").ToUpperInvariant() & Guid.NewGuid().ToString("N").Substring(0, 12).ToUpperInvariant()
        End Function
    End Class
End Namespace
