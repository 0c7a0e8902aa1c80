' Stand-in for a Word document (Microsoft.Office.Interop.Word.Document): the real file in the
' .docx format (word/document.xml for the text, docProps/core.xml for the built-in properties,
' docProps/custom.xml for the custom ones), read on Open and written on Save/SaveAs.
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word

    Partial Public Class Document
        Private Shared ReadOnly W As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        Private Shared ReadOnly CustomNs As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/custom-properties"
        Private Shared ReadOnly VT As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/docPropsVTypes"
        Private Shared ReadOnly CoreNs As XNamespace = "http://schemas.openxmlformats.org/package/2006/metadata/core-properties"
        Private Shared ReadOnly DC As XNamespace = "http://purl.org/dc/elements/1.1/"
        Private Shared ReadOnly DCTerms As XNamespace = "http://purl.org/dc/terms/"
        ' built-in property → core.xml element
        Private Shared ReadOnly Core As New Dictionary(Of String, XName) From {
            {"Title", DC + "title"}, {"Subject", DC + "subject"}, {"Author", DC + "creator"}, {"Keywords", CoreNs + "keywords"},
            {"Comments", DC + "description"}, {"Last Author", CoreNs + "lastModifiedBy"}, {"Category", CoreNs + "category"},
            {"Creation Date", DCTerms + "created"}, {"Last Save Time", DCTerms + "modified"}}
        ' custom property type → its variant element
        Private Shared ReadOnly Kinds As New Dictionary(Of MsoDocProperties, String) From {
            {MsoDocProperties.msoPropertyTypeString, "lpwstr"}, {MsoDocProperties.msoPropertyTypeBoolean, "bool"},
            {MsoDocProperties.msoPropertyTypeDate, "filetime"}, {MsoDocProperties.msoPropertyTypeNumber, "i4"},
            {MsoDocProperties.msoPropertyTypeFloat, "r8"}}

        Private ReadOnly _app As Application
        Private ReadOnly _custom As New DocumentProperties()
        Private ReadOnly _builtIn As New DocumentProperties()

        ' New Document: a new, unsaved document of a Word of its own
        Public Sub New()
            Me.New(New Application(), "Document1")
        End Sub

        Friend Sub New(app As Application, fullName As String)
            _app = app
            Me.FullName = fullName
            For Each p In Core.Keys
                _builtIn.Add(p, False, If(p.EndsWith("Date") OrElse p.EndsWith("Time"), MsoDocProperties.msoPropertyTypeDate, MsoDocProperties.msoPropertyTypeString))
            Next
            Text = ""
            If File.Exists(fullName) Then Read()
            Saved = True
        End Sub

        Friend Property Text As String

        Public Property FullName As String
        Public Property Saved As Boolean

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property

        ' the folder of the file; "" for a document never saved
        Public ReadOnly Property Path As String
            Get
                Return If(IO.Path.IsPathRooted(FullName), IO.Path.GetDirectoryName(FullName), "")
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property CustomDocumentProperties As Object
            Get
                Return _custom
            End Get
        End Property

        Public ReadOnly Property BuiltInDocumentProperties As Object
            Get
                Return _builtIn
            End Get
        End Property

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me)
            End Get
        End Property

        Friend Sub Insert(position As Integer, s As String)
            Text = Text.Insert(position, s)
            Saved = False
        End Sub

        Public Sub Activate()
            Dim previous = _app.Documents.Active
            _app.Documents.Active = Me
            _app.Activated(Me, previous)
        End Sub

        ' DocumentBeforeSave first (an add-in may cancel); a document never saved goes to its name
        ' in the current folder
        Public Sub Save()
            If Not _app.BeforeSave(Me, Path = "") Then Return
            If Path = "" Then FullName = IO.Path.GetFullPath(FullName & ".docx")
            Write()
        End Sub

        Public Sub SaveAs(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing)
            If Not _app.BeforeSave(Me, False) Then Return
            If FileName IsNot Nothing Then FullName = IO.Path.GetFullPath(CStr(FileName))
            Write()
        End Sub

        Public Sub SaveAs2(Optional FileName As Object = Nothing, Optional FileFormat As Object = Nothing)
            SaveAs(FileName, FileFormat)
        End Sub

        ' DocumentBeforeClose first (an add-in may cancel); unsaved changes are saved, dropped or
        ' asked about, as SaveChanges says (asking by default)
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
            If Not _app.BeforeClose(Me) Then Return
            If Not Saved Then
                Dim how = If(SaveChanges Is Nothing, WdSaveOptions.wdPromptToSaveChanges, CType(SaveChanges, WdSaveOptions))
                If how = WdSaveOptions.wdPromptToSaveChanges Then
                    Select Case MessageBox.Show("Do you want to save the changes to " & Name & "?", "Word", MessageBoxButtons.YesNoCancel)
                        Case DialogResult.Cancel : Return
                        Case DialogResult.Yes : how = WdSaveOptions.wdSaveChanges
                    End Select
                End If
                If how = WdSaveOptions.wdSaveChanges Then Save()
            End If
            _app.Documents.Remove(Me)
        End Sub

        Private Sub Read()
            Using zip = ZipFile.OpenRead(FullName)
                Dim body = Part(zip, "word/document.xml")
                If body IsNot Nothing Then
                    Text = String.Join(vbCr, body.Descendants(W + "p").Select(
                        Function(p) String.Concat(p.Descendants().Select(Function(e) If(e.Name = W + "t", e.Value, If(e.Name = W + "br", ChrW(11), If(e.Name = W + "tab", vbTab, "")))))))
                    ReadBookmarks(body)
                End If
                Dim coreXml = Part(zip, "docProps/core.xml")
                If coreXml IsNot Nothing Then
                    For Each p In Core.Keys
                        Dim e = coreXml.Root.Element(Core(p))
                        If e IsNot Nothing AndAlso e.Value <> "" Then _builtIn(p) = Parse(e.Value, CType(_builtIn(p), DocumentProperty).Type)
                    Next
                End If
                Dim custom = Part(zip, "docProps/custom.xml")
                If custom IsNot Nothing Then
                    For Each p In custom.Root.Elements(CustomNs + "property")
                        Dim v = p.Elements().First()
                        Dim kind = Kinds.First(Function(k) k.Value = v.Name.LocalName).Key
                        _custom.Add(CStr(p.Attribute("name")), False, kind, Parse(v.Value, kind))
                    Next
                End If
            End Using
        End Sub

        ' a value as the file keeps it (Format) back in its type
        Private Shared Function Parse(s As String, kind As MsoDocProperties) As Object
            Select Case kind
                Case MsoDocProperties.msoPropertyTypeBoolean : Return s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase)
                Case MsoDocProperties.msoPropertyTypeDate : Return Date.Parse(s, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind).ToLocalTime()
                Case MsoDocProperties.msoPropertyTypeFloat : Return Double.Parse(s, Globalization.CultureInfo.InvariantCulture)
                Case Else : Return s
            End Select
        End Function

        Private Shared Function Part(zip As ZipArchive, name As String) As XDocument
            Dim entry = zip.GetEntry(name)
            If entry Is Nothing Then Return Nothing
            Using s = entry.Open()
                Return XDocument.Load(s)
            End Using
        End Function

        Private Sub Write()
            _builtIn("Last Save Time") = Now
            If _builtIn("Creation Date").Value Is Nothing Then _builtIn("Creation Date") = Now
            Dim paragraphs = Text.Split(ChrW(13)).Select(Function(p) New XElement(W + "p", New XElement(W + "r",
                p.Split(ChrW(11)).SelectMany(Function(line, i) If(i = 0, {}, {New XElement(W + "br")}).Concat({New XElement(W + "t", New XAttribute(XNamespace.Xml + "space", "preserve"), line)})))))
            Dim files As New Dictionary(Of String, XElement) From {
                {"[Content_Types].xml", XElement.Parse("<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/>" &
                    "<Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/><Override PartName=""/docProps/core.xml"" ContentType=""application/vnd.openxmlformats-package.core-properties+xml""/>" &
                    "<Override PartName=""/docProps/custom.xml"" ContentType=""application/vnd.openxmlformats-officedocument.custom-properties+xml""/></Types>")},
                {"_rels/.rels", XElement.Parse("<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/>" &
                    "<Relationship Id=""rId2"" Type=""http://schemas.openxmlformats.org/package/2006/relationships/metadata/core-properties"" Target=""docProps/core.xml""/><Relationship Id=""rId3"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/custom-properties"" Target=""docProps/custom.xml""/></Relationships>")},
                {"word/document.xml", New XElement(W + "document", New XAttribute(XNamespace.Xmlns + "w", W), New XElement(W + "body", paragraphs))},
                {"docProps/core.xml", New XElement(CoreNs + "coreProperties", New XAttribute(XNamespace.Xmlns + "cp", CoreNs), New XAttribute(XNamespace.Xmlns + "dc", DC), New XAttribute(XNamespace.Xmlns + "dcterms", DCTerms),
                    Core.Where(Function(c) _builtIn(c.Key).Value IsNot Nothing).Select(Function(c) New XElement(c.Value, Format(_builtIn(c.Key).Value))))},
                {"docProps/custom.xml", New XElement(CustomNs + "Properties", New XAttribute(XNamespace.Xmlns + "vt", VT),
                    _custom.Cast(Of DocumentProperty)().Select(Function(p, i) New XElement(CustomNs + "property", New XAttribute("fmtid", "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"), New XAttribute("pid", i + 2), New XAttribute("name", p.Name),
                        New XElement(VT + Kinds(p.Type), Format(p.Value)))))}}
            ' the other parts of a file (styles, pictures …) stay as they are
            Using zip = ZipFile.Open(FullName, If(File.Exists(FullName), ZipArchiveMode.Update, ZipArchiveMode.Create))
                For Each f In files
                    If zip.Mode = ZipArchiveMode.Update Then zip.GetEntry(f.Key)?.Delete()
                    Using w As New StreamWriter(zip.CreateEntry(f.Key).Open())
                        f.Value.Save(w, SaveOptions.DisableFormatting)
                    End Using
                Next
            End Using
            Saved = True
        End Sub

        ' a value as the file keeps it: dates in ISO form, Booleans as true/false
        Private Shared Function Format(v As Object) As String
            If TypeOf v Is Date Then Return CDate(v).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")
            If TypeOf v Is Boolean Then Return If(CBool(v), "true", "false")
            If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
            Return CStr(v)
        End Function
    End Class
End Namespace
