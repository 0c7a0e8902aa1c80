' Stand-in for Word's bookmarks and legacy form fields, the document's Range with its Find (replace all) and the
' application's window (Microsoft.Office.Interop.Word): bookmarks are the w:bookmarkStart/End spans
' of the file's text; setting a bookmark's Range.Text replaces its span. A form field (w:ffData: text
' 70, check box 71, drop-down 83) is the span of the bookmark of its name. Made visible, Word is a
' plain window showing the active document's text.
Imports System.Windows.Forms
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Word

    Partial Public Class Document
        Friend ReadOnly Spans As New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)

        Friend ReadOnly FieldKinds As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property Bookmarks As New Bookmarks(Me)
        Public ReadOnly Property FormFields As New FormFields(Me)

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            Return New Range(Me)
        End Function

        ' each bookmark's start and end in Text, counted as Read joins the paragraphs
        Private Sub ReadBookmarks(body As XDocument)
            Dim pos = 0, open As New Dictionary(Of String, String)
            For Each p In body.Descendants(W + "p")
                For Each e In p.Descendants()
                    If e.Name = W + "t" Then pos += e.Value.Length
                    If e.Name = W + "br" OrElse e.Name = W + "tab" Then pos += 1
                    If e.Name = W + "bookmarkStart" Then open(CStr(e.Attribute(W + "id"))) = CStr(e.Attribute(W + "name")) : Spans(CStr(e.Attribute(W + "name"))) = {pos, pos}
                    If e.Name = W + "ffData" Then FieldKinds(CStr(e.Element(W + "name")?.Attribute(W + "val"))) = If(e.Element(W + "checkBox") IsNot Nothing, 71, If(e.Element(W + "ddList") IsNot Nothing, 83, 70))
                    If e.Name = W + "bookmarkEnd" AndAlso open.ContainsKey(CStr(e.Attribute(W + "id"))) Then Spans(open(CStr(e.Attribute(W + "id"))))(1) = pos
                Next
                pos += 1
            Next
        End Sub

        ' the text from start to end becomes s; later spans move with it
        Friend Sub Replace(start As Integer, [end] As Integer, s As String)
            Text = Text.Substring(0, start) & s & Text.Substring([end])
            For Each span In Spans.Values
                For i = 0 To 1
                    If span(i) >= [end] Then span(i) += s.Length - ([end] - start) Else If span(i) > start Then span(i) = start + s.Length
                Next
            Next
            Saved = False
        End Sub
    End Class

    Public Class Bookmarks
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        ' a bookmark the document lacks is an error, as in Word
        Default Public ReadOnly Property Item(Index As Object) As Bookmark
            Get
                If Not _doc.Spans.ContainsKey(CStr(Index)) Then Throw New System.Runtime.InteropServices.COMException("The requested member of the collection does not exist.")
                Return New Bookmark(_doc, CStr(Index))
            End Get
        End Property

        Public Function Exists(Name As String) As Boolean
            Return _doc.Spans.ContainsKey(Name)
        End Function
    End Class

    Public Class FormFields
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As FormField
            Get
                If Not _doc.FieldKinds.ContainsKey(CStr(Index)) OrElse Not _doc.Spans.ContainsKey(CStr(Index)) Then Throw New System.Runtime.InteropServices.COMException("The requested member of the collection does not exist.")
                Return New FormField(_doc, CStr(Index))
            End Get
        End Property
    End Class

    Public Class FormField
        Private ReadOnly _range As BookmarkRange

        Friend Sub New(doc As Document, name As String)
            Type = doc.FieldKinds(name)
            _range = New BookmarkRange(doc, name)
        End Sub

        Public ReadOnly Property Type As Integer

        Public Property Result As String
            Get
                Return _range.Text
            End Get
            Set(value As String)
                _range.Text = value
            End Set
        End Property
    End Class

    Public Class Bookmark
        Friend Sub New(doc As Document, name As String)
            Range = New BookmarkRange(doc, name)
        End Sub

        Public ReadOnly Property Range As BookmarkRange
    End Class

    ' a bookmark's span of the text
    Public Class BookmarkRange
        Private ReadOnly _doc As Document
        Private ReadOnly _name As String

        Friend Sub New(doc As Document, name As String)
            _doc = doc
            _name = name
        End Sub

        Public Property Text As String
            Get
                Dim span = _doc.Spans(_name)
                Return _doc.Text.Substring(span(0), span(1) - span(0))
            End Get
            Set(value As String)
                Dim span = _doc.Spans(_name)
                _doc.Replace(span(0), span(1), value)
                span(1) = span(0) + value.Length
            End Set
        End Property
    End Class

    Partial Public Class Range
        Public ReadOnly Property Find As New Find(Me)

        Friend ReadOnly Property Document As Document
            Get
                Return _doc
            End Get
        End Property
    End Class

    ' replace all (Replace:=2, wdReplaceAll) of a text in the range; "^p" is a paragraph mark
    Public Class Find
        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Public Function Execute(Optional FindText As Object = Nothing, Optional MatchCase As Object = Nothing, Optional MatchWholeWord As Object = Nothing, Optional MatchWildcards As Object = Nothing,
                                Optional MatchSoundsLike As Object = Nothing, Optional MatchAllWordForms As Object = Nothing, Optional Forward As Object = Nothing, Optional Wrap As Object = Nothing,
                                Optional Format As Object = Nothing, Optional ReplaceWith As Object = Nothing, Optional Replace As Object = Nothing) As Boolean
            Dim doc = _range.Document, what = CStr(FindText), found = False
            Dim [with] = CStr(If(ReplaceWith, "")).Replace("^p", vbCr)
            Dim i = doc.Text.IndexOf(what, StringComparison.Ordinal)
            While i >= 0 AndAlso what <> ""
                found = True
                doc.Replace(i, i + what.Length, [with])
                If CInt(If(Replace, 0)) <> 2 Then Exit While
                i = doc.Text.IndexOf(what, i + [with].Length, StringComparison.Ordinal)
            End While
            Return found
        End Function
    End Class

    Partial Public Class Application
        Private _window As Form

        Public Sub Activate()
        End Sub

        ' the plain window: the active document's name and text
        Public Property Visible As Boolean
            Get
                Return _window IsNot Nothing AndAlso _window.Visible
            End Get
            Set(value As Boolean)
                If Not value Then _window?.Hide() : Return
                If _window Is Nothing OrElse _window.IsDisposed Then
                    _window = New Form With {.Width = 600, .Height = 400}
                    _window.Controls.Add(New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True})
                End If
                _window.Text = If(Documents.Active Is Nothing, "Word", Documents.Active.Name & " - Word")
                _window.Controls(0).Text = If(Documents.Active?.Text, "").Replace(vbCr, vbCrLf)
                _window.Show()
            End Set
        End Property
    End Class
End Namespace
