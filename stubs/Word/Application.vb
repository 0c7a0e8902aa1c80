' Stand-in for Word (Microsoft.Office.Interop.Word), the host application: plain. Documents are
' real .docx files (see Document.vb); the selection inserts text; closing and saving raise the
' application events an add-in handles. Nothing is rendered.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Word

    Public Enum WdSaveOptions
        wdDoNotSaveChanges = 0
        wdSaveChanges = -1
        wdPromptToSaveChanges = -2
    End Enum

    Public Delegate Sub ApplicationEvents4_DocumentBeforeCloseEventHandler(Doc As Document, ByRef Cancel As Boolean)
    Public Delegate Sub ApplicationEvents4_DocumentBeforeSaveEventHandler(Doc As Document, ByRef SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub ApplicationEvents4_DocumentOpenEventHandler(Doc As Document)
    Public Delegate Sub ApplicationEvents4_WindowActivateEventHandler(Doc As Document, Wn As Window)
    Public Delegate Sub ApplicationEvents4_WindowDeactivateEventHandler(Doc As Document, Wn As Window)

    <ComVisible(True), ProgId("Word.Application")>
    Partial Public Class Application
        Public Event DocumentBeforeClose As ApplicationEvents4_DocumentBeforeCloseEventHandler
        Public Event DocumentBeforeSave As ApplicationEvents4_DocumentBeforeSaveEventHandler
        Public Event DocumentOpen As ApplicationEvents4_DocumentOpenEventHandler
        Public Event WindowActivate As ApplicationEvents4_WindowActivateEventHandler
        Public Event WindowDeactivate As ApplicationEvents4_WindowDeactivateEventHandler

        Public Sub New()
            Documents = New Documents(Me)
            Selection = New Selection(Me)
        End Sub

        Public ReadOnly Property Documents As Documents
        Public ReadOnly Property Selection As Selection
        Public ReadOnly Property NormalTemplate As New Template()

        ' the last document opened or activated; none is an error, as in Word
        Public ReadOnly Property ActiveDocument As Document
            Get
                If Documents.Active Is Nothing Then Throw New COMException("This command is not available because no document is open.")
                Return Documents.Active
            End Get
        End Property

        ' Quit closes every document as Word does (each raising DocumentBeforeClose)
        Public Sub Quit(Optional SaveChanges As Object = Nothing)
            For Each d In Documents.Cast(Of Document)().Reverse().ToList()
                d.Close(SaveChanges)
            Next
        End Sub

        Friend Sub Activated(doc As Document, previous As Document)
            If previous IsNot Nothing AndAlso previous IsNot doc Then RaiseEvent WindowDeactivate(previous, New Window())
            Selection.MoveTo(doc, doc.Text.Length)
            RaiseEvent WindowActivate(doc, New Window())
        End Sub

        Friend Sub Opened(doc As Document)
            RaiseEvent DocumentOpen(doc)
        End Sub

        Friend Function BeforeSave(doc As Document, saveAsUI As Boolean) As Boolean
            Dim cancel = False
            RaiseEvent DocumentBeforeSave(doc, saveAsUI, cancel)
            Return Not cancel
        End Function

        Friend Function BeforeClose(doc As Document) As Boolean
            Dim cancel = False
            RaiseEvent DocumentBeforeClose(doc, cancel)
            Return Not cancel
        End Function
    End Class

    Public Class Documents
        Implements IEnumerable
        Private ReadOnly _app As Application
        Private ReadOnly _list As New List(Of Document)
        Private _added As Integer

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Friend Property Active As Document

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Open(FileName As Object) As Document
            Dim doc As New Document(_app, IO.Path.GetFullPath(CStr(FileName)))
            Add(doc)
            _app.Opened(doc)
            Return doc
        End Function

        ' a new blank document, named as Word names them until it is saved
        Public Function Add() As Document
            _added += 1
            Dim doc As New Document(_app, "Document" & _added)
            Add(doc)
            Return doc
        End Function

        Private Sub Add(doc As Document)
            _list.Add(doc)
            doc.Activate()
        End Sub

        Friend Sub Remove(doc As Document)
            _list.Remove(doc)
            If Active Is doc Then
                Active = Nothing
                If _list.Count > 0 Then _list(_list.Count - 1).Activate()
            End If
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    ' The insertion point (or selected span) in the active document's text.
    Public Class Selection
        Private ReadOnly _app As Application
        Private _doc As Document

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Public Property Start As Integer
        Public Property [End] As Integer

        Friend Sub MoveTo(doc As Document, position As Integer)
            _doc = doc
            Start = position
            [End] = position
        End Sub

        ' the text goes after the selection, which then extends over it
        Public Sub InsertAfter(Text As String)
            _doc.Insert([End], Text)
            [End] += Text.Length
        End Sub

        ' collapses the selection and moves the insertion point to the start of the next line
        ' (after the next paragraph mark or line break), else to the end of the document
        Public Function MoveDown(Optional Unit As Object = Nothing, Optional Count As Object = Nothing, Optional Extend As Object = Nothing) As Integer
            Dim text = _doc.Text
            Dim i = text.IndexOfAny({ChrW(13), ChrW(11)}, [End])
            MoveTo(_doc, If(i < 0, text.Length, i + 1))
            Return If(i < 0, 0, 1)
        End Function
    End Class

    ' a span of a document's text
    Partial Public Class Range
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return _doc.Text
            End Get
        End Property
    End Class

    Public Class Template
        Public Property Saved As Boolean = True
    End Class

    Public Class Window
    End Class
End Namespace
