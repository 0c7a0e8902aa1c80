' Stand-in for Excel's Workbooks, Workbook and workbook connections: a workbook is the real .xlsx
' file; its connections are read from xl/connections.xml (ODBC connection string, command text).
' For Excel's viewer a copy holding its cells and connections as they are now can be written.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly _app As Application
        Private ReadOnly _list As New List(Of Workbook)

        Friend Sub New(app As Application)
            _app = app
        End Sub

        Friend ReadOnly Property Active As Workbook
            Get
                Return If(_list.Count = 0, Nothing, _list(_list.Count - 1))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Open(Filename As String) As Workbook
            Dim wb As New Workbook(_app, Filename)
            _list.Add(wb)
            _app.ShowWindow()
            Return wb
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _app As Application

        Friend Sub New(app As Application, path As String)
            _app = app
            FullName = path
            Connections = New Connections()
            Using zip = ZipFile.OpenRead(path)
                CType(Worksheets(1), Worksheet).Read(zip)
                Dim entry = zip.GetEntry("xl/connections.xml")
                If entry Is Nothing Then Exit Sub
                Using s = entry.Open()
                    Dim doc = XDocument.Load(s)
                    For Each c In doc.Root.Elements()
                        Connections.Add(New WorkbookConnection(c))
                    Next
                End Using
            End Using
        End Sub

        Public ReadOnly Property FullName As String
        Public ReadOnly Property Connections As Connections
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Worksheets(1)
            End Get
        End Property
        Public ReadOnly Property CustomDocumentProperties As Object = New Microsoft.Office.Core.DocumentProperties()
        Public Property ConnectionsEnabled As Boolean

        Public Sub EnableConnections()
            ConnectionsEnabled = True
        End Sub

        ' Refreshing needs the data source's driver, which only real Excel has: the count of
        ' refreshes is kept so a caller can see it happened.
        Public Sub RefreshAll()
            Refreshed += 1
            _app.ShowWindow()
        End Sub

        Public Property Refreshed As Integer

        ' a copy of the workbook in a new temporary folder, its first sheet's cells and its
        ' connections' connection strings and command texts as they are now; returns its path
        Friend Function SaveCopy() As String
            Dim S As XNamespace = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
            Dim copy = Path.Combine(Path.GetTempPath(), "excel-" & Guid.NewGuid().ToString("N"), Path.GetFileNameWithoutExtension(FullName) & ".xlsx")
            Directory.CreateDirectory(Path.GetDirectoryName(copy))
            If File.Exists(FullName) Then File.Copy(FullName, copy)
            Using zip = ZipFile.Open(copy, ZipArchiveMode.Update)
                Dim cells = CType(ActiveSheet, Worksheet).CellList.Values.Where(Function(r) r.Value IsNot Nothing)
                Dim sheet As New XElement(S + "worksheet", New XElement(S + "sheetData", cells.GroupBy(Function(r) r.Row).OrderBy(Function(g) g.Key).Select(
                    Function(g) New XElement(S + "row", New XAttribute("r", g.Key), g.OrderBy(Function(r) r.Column).Select(
                        Function(r) If(IsNumeric(r.Value) AndAlso Not TypeOf r.Value Is String AndAlso Not TypeOf r.Value Is Boolean,
                                       New XElement(S + "c", New XAttribute("r", r.A1), New XElement(S + "v", Convert.ToString(r.Value, Globalization.CultureInfo.InvariantCulture))),
                                       New XElement(S + "c", New XAttribute("r", r.A1), New XAttribute("t", "inlineStr"), New XElement(S + "is", New XElement(S + "t", Convert.ToString(r.Value))))))))))
                Write(zip, "xl/worksheets/sheet1.xml", New XDocument(sheet))
                Dim entry = zip.GetEntry("xl/connections.xml")
                If entry IsNot Nothing Then
                    Dim doc As XDocument
                    Using st = entry.Open()
                        doc = XDocument.Load(st)
                    End Using
                    For Each c In doc.Root.Elements()
                        Dim dbPr = c.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "dbPr")
                        Dim odbc = Connections(CStr(c.Attribute("name")))?.ODBCConnection
                        If dbPr Is Nothing OrElse odbc Is Nothing Then Continue For
                        dbPr.SetAttributeValue("connection", odbc.Connection)
                        dbPr.SetAttributeValue("command", odbc.CommandText)
                    Next
                    Write(zip, "xl/connections.xml", doc)
                End If
            End Using
            Return copy
        End Function

        Private Shared Sub Write(zip As ZipArchive, name As String, doc As XDocument)
            zip.GetEntry(name)?.Delete()
            Using st = zip.CreateEntry(name).Open()
                doc.Save(st)
            End Using
        End Sub
    End Class

    Public Class Connections
        Implements IEnumerable
        Private ReadOnly _list As New List(Of WorkbookConnection)

        Friend Sub Add(c As WorkbookConnection)
            _list.Add(c)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ' 1-based, as in Excel
        Default Public ReadOnly Property Item(Index As Object) As WorkbookConnection
            Get
                If TypeOf Index Is String Then Return _list.Find(Function(c) c.Name = CStr(Index))
                Return _list(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Class WorkbookConnection
        Friend Sub New(c As XElement)
            Name = CStr(c.Attribute("name"))
            ' type 1 is ODBC in the file format
            Dim kind = CInt(If(CStr(c.Attribute("type")), "0"))
            Dim dbPr = c.Elements().FirstOrDefault(Function(e) e.Name.LocalName = "dbPr")
            If kind = 1 AndAlso dbPr IsNot Nothing Then
                Type = XlConnectionType.xlConnectionTypeODBC
                ODBCConnection = New ODBCConnection With {
                    .Connection = CStr(dbPr.Attribute("connection")),
                    .CommandText = CStr(dbPr.Attribute("command"))}
            Else
                Type = XlConnectionType.xlConnectionTypeOLEDB
            End If
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Type As XlConnectionType
        Public ReadOnly Property ODBCConnection As ODBCConnection
    End Class

    Public Class ODBCConnection
        Public Property Connection As Object
        Public Property CommandText As Object
    End Class
End Namespace
