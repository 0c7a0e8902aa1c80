' Stand-in for Excel's worksheet, ranges and hyperlinks: the first sheet of the workbook file
' (xl/worksheets/sheet1.xml with xl/sharedStrings.xml), its cells held by row and column.
Imports System.IO.Compression
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    Public Class Worksheet
        Private Shared ReadOnly S As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        Friend Sub New(zip As ZipArchive)
            ActiveCell = New Range(Me, 1, 1)
            Hyperlinks = New Hyperlinks()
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
                    Dim r = Excel.Range.Parse(CStr(c.Attribute("r")))
                    Dim v = CStr(c.Element(S + "v"))
                    Select Case CStr(c.Attribute("t"))
                        Case "s" : Values(r) = strings(CInt(v))
                        Case "inlineStr" : Values(r) = String.Concat(c.Descendants(S + "t").Select(Function(t) t.Value))
                        Case "str" : Values(r) = v
                        Case "b" : Values(r) = v = "1"
                        Case Else : If v IsNot Nothing Then Values(r) = Double.Parse(v, Globalization.CultureInfo.InvariantCulture)
                    End Select
                Next
            End Using
        End Sub

        Friend ReadOnly Property ActiveCell As Range

        Public ReadOnly Property Hyperlinks As Hyperlinks

        ' every cell: Cells(row, column) is one of them
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1)
            End Get
        End Property

        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim r = Excel.Range.Parse(CStr(Cell1))
                Return New Range(Me, r.Item1, r.Item2)
            End Get
        End Property
    End Class

    ' a cell of a worksheet (a range of one cell)
    Public Class Range
        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet, row As Integer, column As Integer)
            _sheet = sheet
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        ' the cell at this offset (1-based) from the range's first cell
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return New Range(_sheet, Row + CInt(RowIndex) - 1, Column + CInt(If(ColumnIndex, 1)) - 1)
            End Get
        End Property

        ' an empty cell is Nothing, as in Excel
        Public Property Value As Object
            Get
                Dim v As Object = Nothing
                _sheet.Values.TryGetValue(Tuple.Create(Row, Column), v)
                Return v
            End Get
            Set(v As Object)
                _sheet.Values(Tuple.Create(Row, Column)) = v
            End Set
        End Property

        Public ReadOnly Property Hyperlinks As Hyperlinks
            Get
                Return _sheet.Hyperlinks
            End Get
        End Property

        ' "B12" → (12, 2)
        Friend Shared Function Parse(address As String) As Tuple(Of Integer, Integer)
            Dim letters = New String(address.Replace("$", "").TakeWhile(AddressOf Char.IsLetter).ToArray()).ToUpperInvariant()
            Dim col = letters.Aggregate(0, Function(n, ch) n * 26 + AscW(ch) - 64)
            Return Tuple.Create(CInt(address.Replace("$", "").Substring(letters.Length)), col)
        End Function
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
