' Form1 starts Excel and Outlook when constructed and reads a report name and two ids from the
' command line. On load it finds, in the "Reports" subfolder of an Outlook folder located through
' IDs stored in the registry, the item whose subject equals the report name. It saves that item's
' first attachment under APPDATA\SalesOutlook and opens it in Excel. Before refreshing, it points
' each ODBC connection at the local folder and replaces the placeholders MyID1 and MyID with the
' ids. A wait form shows during loading, then the form closes and the closing handlers release
' Excel and quit Outlook.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.SystemIcons
Imports Microsoft.Win32
Imports Microsoft.Office.Interop

Public Class Form1
    ''' <summary>
    ''' Filled from the second and third command-line arguments; while empty, the matching
    ''' placeholder stays in the command text.
    ''' </summary>
    Private id As String = ""
    Private id1 As String = ""
    Private ReportName As String = ""
    ''' <summary>
    ''' WithEvents lets the empty workbook and window handlers at the end bind to Excel events.
    ''' </summary>
    Private WithEvents excApp As Excel.Application
    Private olapp As Outlook.Application

    Declare Function SetParent Lib "user32.dll" Alias "SetParent" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    Public hwnd1 As IntPtr
    ''' <summary>
    ''' Used by Panel1_SizeChanged to fit the window hwnd1 inside this form.
    ''' </summary>
    Declare Function MoveWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nheight As Integer, ByVal repaint As Boolean) As Boolean
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        Try
            ' If Excel cannot start, only a message is shown, construction continues, and excApp
            ' stays Nothing.
            excApp = New Excel.Application
            excApp.Visible = True
        Catch e As Exception
            MsgBox("Excel " & Err.Description)
        End Try
        ' Add any initialization after the InitializeComponent() call.
        Try
            ' Clearing first means Err.Number reflects only the Outlook creation below.
            Err.Clear()
            olapp = New Outlook.Application ' earlybinding
            If Err.Number <> 0 Then
                MsgBox("Outlook" & Err.Description)
            End If
        Catch
            MsgBox("Outlook" & Err.Description)
        End Try

        ' This default stays when no arguments are given; with fewer than three, the index error
        ' jumps to Catch and keeps whatever was assigned before it.
        ReportName = "Excel_DashBoard.xlsx"
        Try
            ' get command line arguments containing ReportName, Criteria1, Criteria2
            Dim args As String() = System.Environment.GetCommandLineArgs()
            ' A "~" stands for a space, so "Sales~Report.xlsx" passed as one argument becomes
            ' "Sales Report.xlsx".
            ReportName = Replace(args(1), "~", " ") ' for commands inside a module
            id = args(2)
            id1 = args(3)
            If ReportName = "" Then
                MsgBox("Syntax: Name.xlxs, id, id1")
                End
            End If
        Catch
            Exit Try
        End Try
        Me.Text = ReportName
    End Sub



    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Every failing call below just continues, so each Err.Clear and Err.Number pair is how
        ' one step's failure is detected.
        On Error Resume Next
        ' CreateSubKey opens the key or creates it; a missing value converts to an empty string.
        Dim reg As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfileFolderID As String = Convert.ToString(reg.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(reg.GetValue("SalesOutlookStoreID"))

        ' Falls back to an already running Outlook when the constructor could not create one.
        If TypeName(olapp) = "Nothing" Then
            Err.Clear()
            olapp = GetObject(, "Outlook.application")
            If Err.Number <> 0 Then
                MsgBox("Outlook" & Err.Description)
            End If
        End If
        If TypeName(olapp) = "Nothing" Then
            MsgBox("Outlook cannot be created")
        End If


        Dim fldr As Outlook.Folder = Nothing
        Err.Clear()
        fldr = olapp.Session.GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID)
        If Err.Number <> 0 Then
            MsgBox("HostFolder " & Err.Description)
        End If
        If TypeName(fldr) = "Nothing" Then MsgBox("Hostfolder not found" & AccountProfileFolderID & " " & SalesOutlookStoreID)


        Dim frmWait As New frmWait
        frmWait.Label1.Text = "Loading " & ReportName & " ..."
        frmWait.Refresh()
        frmWait.Show()
        Dim doc As Outlook.DocumentItem
        doc = fldr.Folders("Reports").Items.Find("[Subject] = '" & ReportName & "'")
        Dim repdir As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim attachments As Outlook.Attachments = doc.Attachments
        ' Only the first attachment is saved, written to repdir under the report's own name.
        attachments.Item(1).SaveAsFile(repdir & "\" & ReportName)

        If TypeName(doc) = "Nothing" Then
            MsgBox("Report " & repdir & "\" & ReportName & " not found")
            End
        End If

        Dim wb As Excel.Workbook = excApp.Workbooks.Open(repdir & "\" & ReportName)

        wb.EnableConnections() 'now that they are disabled by default in xl2013 and >

        If wb.Connections.Count > 0 Then
            For i As Integer = 1 To wb.Connections.Count
                If wb.Connections(i).Type = Excel.XlConnectionType.xlConnectionTypeODBC Then
                    Dim h As Integer
                    If InStr(wb.Connections(i).ODBCConnection.Connection, "SalesOutlookReports") > 0 Then

                        ' Points DBQ at the SalesOutlookReports.mdb stored beside the saved
                        ' report.
                        wb.Connections(i).ODBCConnection.Connection = "ODBC;DSN=SalesOutlookReports;DBQ=" & repdir & "\SalesOutlookReports.mdb;DriverId=25;FIL=MS Access;MaxBufferSize=2048;PageTimeout=5"
                    End If
                    Dim Connect As String = wb.Connections(i).ODBCConnection.CommandText.ToString
                    If InStr(Connect, "SalesOutlookReports") > 0 Then

                        h = InStr(Connect, "Users") - 3
                        Dim z As Integer = InStr(Connect, "Roaming") + 7
                        Dim path As String = Mid(Connect, h, z - h) & "\SalesOutlook"
                        Dim newstr As String = Connect.Replace(path, repdir)
                        Err.Clear()
                        wb.Connections(i).ODBCConnection.CommandText = newstr
                        ' If the assignment fails, the user is asked to edit the command text by
                        ' hand.
                        If Err.Number > 0 Then

                            MsgBox("Remove the path of SalesOutlook Reports (Excel Data Connections) after the from clause in the command text (Not the DataSource. ie 'after the from remove 'C:\users\{username}\appdata\SalesOutlook\SalesOutlookReports'", MsgBoxStyle.Exclamation, "SalesOutlook")

                        End If
                    End If
                    ' Re-read because the path rewrite above may have changed the command text.
                    Connect = wb.Connections(i).ODBCConnection.CommandText.ToString
                    ' MyID1 goes first: replacing MyID first would turn it into <id>1.
                    If id1 <> "" Then
                        If InStr(Connect, "MyID1") > 0 Then
                            wb.Connections(i).ODBCConnection.CommandText = Connect.Replace("MyID1", id1)
                        End If
                    End If
                    Connect = wb.Connections(i).ODBCConnection.CommandText.ToString
                    If id <> "" Then
                        If InStr(Connect, "MyID") > 0 Then
                            wb.Connections(i).ODBCConnection.CommandText = Connect.Replace("MyID", id)
                        End If
                    End If
                End If

            Next
        End If
        ' Runs the rewritten queries, so the workbook shows data for the given ids.
        wb.RefreshAll()
        frmWait.Hide()
        frmWait.Close()
        frmWait.Dispose()
        excApp.Visible = True
        excApp.WindowState = Excel.XlWindowState.xlMinimized
        excApp.WindowState = Excel.XlWindowState.xlNormal
        Me.Hide()
        ' Because olapp is cleared here, the Quit calls in the closing handlers raise errors that
        ' their Catch blocks absorb.
        olapp = Nothing
        Me.Close()
    End Sub

    Private Sub Form1_AutoSizeChanged(sender As Object, e As EventArgs) Handles Me.AutoSizeChanged
    End Sub

    Private Sub Panel1_SizeChanged(sender As Object, e As EventArgs) Handles Panel1.SizeChanged
        ' Leaves 20 pixels of width and 45 of height for the form's border and caption.
        MoveWindow(hwnd1, 0, 0, Me.Width - 20, Me.Height - 45, True)
    End Sub

    Private Sub Form1_Leave(sender As Object, e As EventArgs) Handles Me.Leave

    End Sub

    Private Sub Form1_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Form1_Closing runs first and sets excApp to Nothing, so this release fails and Catch
        ' skips the remaining steps.
        Try
            ReleaseComObject(excApp)
            excApp = Nothing
            With olapp
                .Quit()
            End With
            ' Collecting twice and waiting for finalizers lets the runtime wrappers release their
            ' remaining COM references.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()

        Catch
            Exit Try
        End Try


    End Sub

    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' The active workbook is released before the application that owns it.
            ReleaseComObject(excApp.ActiveWorkbook)
            ReleaseComObject(excApp)
            excApp = Nothing
            With olapp
                .Quit()
            End With
        Catch
            Exit Try
        End Try
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Exit Sub


    End Sub

    Private Sub excApp_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean) Handles excApp.WorkbookBeforeClose
    End Sub

    Private Sub excApp_WindowActivate(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal Wn As Microsoft.Office.Interop.Excel.Window) Handles excApp.WindowActivate

    End Sub
End Class
