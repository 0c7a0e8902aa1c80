' Stand-in for Excel (Microsoft.Office.Interop.Excel), the host application: plain. Workbooks are
' the real .xlsx files, read for their workbook connections; nothing is rendered beyond a plain
' window listing the open workbooks, their first sheet's cells and their connections.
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

        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler
        Public Event WindowActivate As AppEvents_WindowActivateEventHandler

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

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

        ' The plain window: one line per open workbook, per filled cell and per connection's command text.
        Friend Sub ShowWindow()
            If Not _visible Then Exit Sub
            If _window Is Nothing OrElse _window.IsDisposed Then
                _window = New Form With {.Text = "Excel", .Width = 600, .Height = 300}
                _window.Controls.Add(New ListBox With {.Dock = DockStyle.Fill})
            End If
            Dim list = CType(_window.Controls(0), ListBox)
            list.Items.Clear()
            For Each wb As Workbook In Workbooks
                list.Items.Add(wb.FullName)
                For Each c In CType(wb.ActiveSheet, Worksheet).CellList.OrderBy(Function(kv) kv.Key).Select(Function(kv) kv.Value).Where(Function(r) Convert.ToString(r.Value) <> "")
                    list.Items.Add("  " & c.A1 & ": " & Convert.ToString(c.Value))
                Next
                For Each c As WorkbookConnection In wb.Connections
                    If c.ODBCConnection IsNot Nothing Then list.Items.Add("  " & c.Name & ": " & c.ODBCConnection.CommandText)
                Next
            Next
            _window.Show()
        End Sub

        Friend Sub RaiseBeforeClose(wb As Workbook, ByRef cancel As Boolean)
            RaiseEvent WorkbookBeforeClose(wb, cancel)
        End Sub
    End Class

    Public Class Window
    End Class
End Namespace
