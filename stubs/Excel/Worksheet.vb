' Stand-in for Excel's new workbooks, worksheets and ranges (Microsoft.Office.Interop.Excel): a
' workbook made by Workbooks.Add has one sheet, "Sheet1"; cells keep their values and formats in
' memory. A workbook opened from a file has its first sheet's cells (xl/worksheets/sheet1.xml with
' xl/sharedStrings.xml) and the workbook's defined names (xl/workbook.xml); hyperlinks added to cells are kept by the sheet.
Imports System.IO.Compression
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    Partial Public Class Application
        Public ReadOnly Property Version As String = "16.0"

        Public Sub Quit()
            Visible = False
        End Sub
    End Class

    Partial Public Class Workbooks
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim wb As New Workbook(_app)
            _list.Add(wb)
            _app.ShowWindow()
            Return wb
        End Function
    End Class

    Partial Public Class Workbook
        Private _sheets As Sheets

        ' a new, unsaved workbook
        Friend Sub New(app As Application)
            _app = app
            FullName = "Book" & (app.Workbooks.Count + 1)
            Connections = New Connections()
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                If _sheets Is Nothing Then _sheets = New Sheets({New Worksheet("Sheet1")})
                Return _sheets
            End Get
        End Property
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _list As List(Of Worksheet)

        Friend Sub New(sheets As IEnumerable(Of Worksheet))
            _list = sheets.ToList()
        End Sub

        ' by name or 1-based index
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return _list.First(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly CellList As New Dictionary(Of Long, Range)
        ' the workbook's defined names of cells: name → A1 reference
        Friend ReadOnly Names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property Name As String
        Friend Property Active As Boolean
        Public ReadOnly Property Hyperlinks As New Hyperlinks()

        ' the cell chosen in Excel's window, else A1
        Private _activeCell As Range
        Friend Property ActiveCell As Range
            Get
                Return If(_activeCell, Cell(1, 1))
            End Get
            Set(value As Range)
                _activeCell = value
            End Set
        End Property

        ' the cells of the file's first sheet
        Friend Sub Read(zip As ZipArchive)
            Dim S As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
            Dim book = zip.GetEntry("xl/workbook.xml")
            If book IsNot Nothing Then
                Using st = book.Open()
                    For Each n In XDocument.Load(st).Descendants(S + "definedName")
                        Names(CStr(n.Attribute("name"))) = n.Value.Substring(n.Value.IndexOf("!"c) + 1)
                    Next
                End Using
            End If
            Dim sheet = zip.GetEntry("xl/worksheets/sheet1.xml")
            If sheet Is Nothing Then Exit Sub
            Dim strings As New List(Of String)
            Dim sharedPart = zip.GetEntry("xl/sharedStrings.xml")
            If sharedPart IsNot Nothing Then
                Using st = sharedPart.Open()
                    strings.AddRange(XDocument.Load(st).Root.Elements(S + "si").Select(Function(si) String.Concat(si.Descendants(S + "t").Select(Function(t) t.Value))))
                End Using
            End If
            Using st = sheet.Open()
                For Each c In XDocument.Load(st).Descendants(S + "c")
                    Dim r = Range(CStr(c.Attribute("r")))
                    Dim v = CStr(c.Element(S + "v"))
                    Select Case CStr(c.Attribute("t"))
                        Case "s" : r.Value = strings(CInt(v))
                        Case "inlineStr" : r.Value = String.Concat(c.Descendants(S + "t").Select(Function(t) t.Value))
                        Case "str" : r.Value = v
                        Case "b" : r.Value = v = "1"
                        Case Else : If v IsNot Nothing Then r.Value = Double.Parse(v, Globalization.CultureInfo.InvariantCulture)
                    End Select
                Next
            End Using
        End Sub

        Public Sub Activate()
            Active = True
        End Sub

        ' the whole sheet; Cells(row, column) is one cell
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1)
            End Get
        End Property

        ' one cell in A1 notation or by its defined name
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                If Names.ContainsKey(CStr(Cell1)) Then Cell1 = Names(CStr(Cell1))
                Dim m = Regex.Match(CStr(Cell1).ToUpperInvariant().Replace("$", ""), "^([A-Z]+)(\d+)$")
                If Not m.Success Then Throw New ArgumentException("Not a cell reference: " & CStr(Cell1))
                Dim col = 0
                For Each ch In m.Groups(1).Value
                    col = col * 26 + (AscW(ch) - AscW("A"c) + 1)
                Next
                Return Cell(CInt(m.Groups(2).Value), col)
            End Get
        End Property

        Friend Function Cell(row As Integer, col As Integer) As Range
            Dim key = CLng(row) * 100000 + col
            Dim r As Range = Nothing
            If Not CellList.TryGetValue(key, r) Then
                r = New Range(Me, row, col)
                CellList(key) = r
            End If
            Return r
        End Function
    End Class

    Public Class Range
        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _row As Integer
        Private ReadOnly _col As Integer

        Friend Sub New(sheet As Worksheet, row As Integer, col As Integer)
            _sheet = sheet
            _row = row
            _col = col
        End Sub

        ' the cell at (row, column) counted from this range's top-left cell
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return _sheet.Cell(_row + CInt(RowIndex) - 1, _col + CInt(If(ColumnIndex, 1)) - 1)
            End Get
        End Property

        Public Property Value As Object
        Public ReadOnly Property Row As Integer
            Get
                Return _row
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return _col
            End Get
        End Property

        ' the cell in A1 notation
        Friend ReadOnly Property A1 As String
            Get
                Dim letters = "", c = _col
                While c > 0
                    letters = ChrW(AscW("A"c) + (c - 1) Mod 26) & letters
                    c = (c - 1) \ 26
                End While
                Return letters & _row
            End Get
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return _sheet.Hyperlinks
            End Get
        End Property

        Public Property ColumnWidth As Object = 8.43
        Public Property HorizontalAlignment As Object = 1
        Public ReadOnly Property Font As New Font()

        ' the recordset's rows from its current one on, one row per sheet row from this cell
        Public Function CopyFromRecordset(Data As Object, Optional MaxRows As Object = Nothing, Optional MaxColumns As Object = Nothing) As Integer
            Dim n = 0
            While Not CBool(Data.EOF) AndAlso (MaxRows Is Nothing OrElse n < CInt(MaxRows))
                For c = 0 To CInt(Data.Fields.Count) - 1
                    _sheet.Cell(_row + n, _col + c).Value = Data.Fields(c).Value
                Next
                n += 1
                Data.MoveNext()
            End While
            Return n
        End Function
    End Class

    Public Class Font
        Public Property Bold As Object = False
    End Class

    Public Class Hyperlinks
        Implements IEnumerable
        Private ReadOnly _list As New List(Of Hyperlink)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Hyperlink
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        ' the anchor cell shows the text (else the address) and links to the address
        Public Function Add(Anchor As Object, Address As String, Optional SubAddress As Object = Nothing, Optional ScreenTip As Object = Nothing, Optional TextToDisplay As Object = Nothing) As Object
            Dim link As New Hyperlink With {.Range = CType(Anchor, Range), .Address = Address, .TextToDisplay = CStr(If(TextToDisplay, Address))}
            link.Range.Value = link.TextToDisplay
            _list.Add(link)
            Return link
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Hyperlink
        Public Property Range As Range
        Public Property Address As String
        Public Property TextToDisplay As String
    End Class
End Namespace
