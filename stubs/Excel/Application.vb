' Stand-in for Excel (Microsoft.Office.Interop.Excel), the host application: plain. Workbooks are
' the real .xlsx files, read for their workbook connections; nothing is rendered beyond a plain
' window: a grid of the active sheet's cells, where a click chooses the active cell, over a list of
' the open workbooks, their first sheet's cells, hyperlinks, custom properties and connections.
' Excel is its own program: built as an exe, it is also the viewer that a program's visible
' workbooks are handed to when that program ends (Viewer.Main).
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlWindowState
        xlMaximized = -4137
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    Public Enum XlConnectionType
        xlConnectionTypeOLEDB = 1
        xlConnectionTypeODBC = 2
        xlConnectionTypeXMLMAP = 3
        xlConnectionTypeTEXT = 4
        xlConnectionTypeWEB = 5
    End Enum

    Public Delegate Sub AppEvents_WorkbookBeforeCloseEventHandler(Wb As Workbook, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WindowActivateEventHandler(Wb As Workbook, Wn As Window)

    <ComVisible(True), ProgId("Excel.Application")>
    Public Class Application
        Private _visible As Boolean
        Private _window As Form
        Private _grid As DataGridView
        Private _filling As Boolean

        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler
        Public Event WindowActivate As AppEvents_WindowActivateEventHandler

        Public Sub New()
            Workbooks = New Workbooks(Me)
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf HandOff
        End Sub

        ' the window's handle (the window is made when first asked for)
        Public ReadOnly Property Hwnd As Integer
            Get
                Return MainWindow.Handle.ToInt32()
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveWorkbook?.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return If(ActiveWorkbook Is Nothing, Nothing, CType(ActiveWorkbook.ActiveSheet, Worksheet).ActiveCell)
            End Get
        End Property
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value Then ShowWindow() Else If _window IsNot Nothing Then _window.Hide()
            End Set
        End Property

        Friend ReadOnly Property MainWindow As Form
            Get
                If _window Is Nothing OrElse _window.IsDisposed Then
                    _window = New Form With {.Text = "Excel", .Width = 600, .Height = 400}
                    _window.Controls.Add(New ListBox With {.Dock = DockStyle.Fill})
                    _grid = New DataGridView With {.Dock = DockStyle.Top, .Height = 220, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersWidth = 50}
                    AddHandler _grid.CurrentCellChanged, Sub()
                                                             If _filling OrElse _grid.CurrentCell Is Nothing OrElse ActiveWorkbook Is Nothing Then Exit Sub
                                                             CType(ActiveWorkbook.ActiveSheet, Worksheet).ActiveCell = CType(ActiveWorkbook.ActiveSheet, Worksheet).Cell(_grid.CurrentCell.RowIndex + 1, _grid.CurrentCell.ColumnIndex + 1)
                                                         End Sub
                    _window.Controls.Add(_grid)
                End If
                Return _window
            End Get
        End Property

        ' The plain window: the active sheet's cells (links blue, underlined) in a grid, whose current
        ' cell is the active cell; below, one line per open workbook, per filled cell, per hyperlink,
        ' per custom property and per connection's command text.
        Friend Sub ShowWindow()
            If Not _visible Then Exit Sub
            Dim list = CType(MainWindow.Controls(0), ListBox)
            list.Items.Clear()
            For Each wb As Workbook In Workbooks
                list.Items.Add(wb.FullName)
                For Each c In CType(wb.ActiveSheet, Worksheet).CellList.OrderBy(Function(kv) kv.Key).Select(Function(kv) kv.Value).Where(Function(r) Convert.ToString(r.Value) <> "")
                    list.Items.Add("  " & c.A1 & ": " & Convert.ToString(c.Value))
                Next
                For Each h As Hyperlink In CType(wb.ActiveSheet, Worksheet).Hyperlinks
                    list.Items.Add("  link " & h.Range.A1 & ": " & h.Address)
                Next
                For Each p As Microsoft.Office.Core.DocumentProperty In wb.CustomDocumentProperties
                    list.Items.Add("  property " & p.Name & " = " & Convert.ToString(p.Value))
                Next
                For Each c As WorkbookConnection In wb.Connections
                    If c.ODBCConnection IsNot Nothing Then list.Items.Add("  " & c.Name & ": " & c.ODBCConnection.CommandText)
                Next
            Next
            _filling = True
            _grid.Rows.Clear()
            If ActiveWorkbook IsNot Nothing Then
                Dim sheet = CType(ActiveWorkbook.ActiveSheet, Worksheet)
                Dim cells = sheet.CellList.Values.Where(Function(r) Convert.ToString(r.Value) <> "").ToList()
                _grid.ColumnCount = Math.Max(8, cells.Select(Function(r) r.Column).DefaultIfEmpty().Max())
                For Each col As DataGridViewColumn In _grid.Columns
                    col.HeaderText = New Range(sheet, 1, col.Index + 1).A1.TrimEnd("1"c)
                    col.SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                _grid.RowCount = Math.Max(20, cells.Select(Function(r) r.Row).DefaultIfEmpty().Max())
                For Each row As DataGridViewRow In _grid.Rows
                    row.HeaderCell.Value = CStr(row.Index + 1)
                Next
                For Each c In cells
                    _grid(c.Column - 1, c.Row - 1).Value = Convert.ToString(c.Value)
                Next
                For Each h As Hyperlink In sheet.Hyperlinks
                    Dim cell = _grid(h.Range.Column - 1, h.Range.Row - 1)
                    cell.Style.ForeColor = Color.Blue
                    cell.Style.Font = New System.Drawing.Font(_grid.Font, FontStyle.Underline)
                    cell.ToolTipText = h.Address
                Next
                Dim active = sheet.ActiveCell
                If active.Row <= _grid.RowCount AndAlso active.Column <= _grid.ColumnCount Then _grid.CurrentCell = _grid(active.Column - 1, active.Row - 1)
            End If
            _filling = False
            _window.Show()
        End Sub

        ' A program's end does not end Excel: the workbooks of a visible Excel still on screen go to
        ' a viewer, Excel's own program, as copies holding their cells and connections as they are now.
        Private Sub HandOff(sender As Object, e As EventArgs)
            If Not _visible OrElse _window Is Nothing OrElse _window.IsDisposed OrElse Workbooks.Count = 0 Then Exit Sub
            Dim files = Workbooks.Cast(Of Workbook)().Select(Function(wb) """" & wb.SaveCopy() & """")
            Process.Start(New ProcessStartInfo(GetType(Application).Assembly.Location, String.Join(" ", files)) With {
                .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True})
        End Sub

        Friend Sub RaiseBeforeClose(wb As Workbook, ByRef cancel As Boolean)
            RaiseEvent WorkbookBeforeClose(wb, cancel)
        End Sub
    End Class

    Public Class Window
    End Class

    ' Excel as a program: mono Microsoft.Office.Interop.Excel.exe <workbook>… shows the workbooks
    ' until the window is closed.
    Public Module Viewer
        <STAThread>
        Public Sub Main(args As String())
            ' a viewer handed on from a program that has ended writes to its pipes, which are
            ' closed: what Mono's Windows Forms write there (an X input method note) goes nowhere
            Console.SetOut(IO.TextWriter.Null)
            Console.SetError(IO.TextWriter.Null)
            Dim app As New Application()
            For Each f In args
                app.Workbooks.Open(f)
            Next
            app.Visible = True
            System.Windows.Forms.Application.Run(app.MainWindow)
        End Sub
    End Module
End Namespace
