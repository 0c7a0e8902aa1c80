' Fills a form with the Excel reports held in a "Reports" subfolder of an Outlook folder, then
' opens the chosen report through an external executable. The folder is located from IDs stored
' under the current user's registry. Load must run before the load button, because the load
' handler sets the folder IDs that the button reads. Three list boxes are filled in step, so the
' same index refers to one message: List1 holds its subject, List2 its description and List3 its
' EntryID.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Excel

Public Class frmSpreadsheet
    Dim objApp As Excel.Application

    Const DT_CALCRECT = &H400
    Const DT_SINGLELINE = &H20
    Const DT_TOP = &H0
    Const LB_GETTEXTLEN = 394
    Const LB_GETTEXT = 393
    Const LB_ITEMFROMPOINT = &H1A9
    Const LB_GETITEMRECT = &H198

    Dim lbWidth As Long
    Public oFolder As MAPIFolder
    Public startFolder As MAPIFolder
    Public objMessCol As Outlook.Items
    Public objMess As Outlook.Items
    ''' <summary>
    ''' The folder EntryID and store ID, read from the registry in the load handler and passed again
    ''' to GetFolderFromID when a report is opened.
    ''' </summary>
    Public fid As String
    Public sid As String
    Public gFolderPath As String
    Public oOutlook As Outlook.Application
    Public oVersion As String
    Dim gAppPath As String
    ''' <summary>
    ''' The caller must assign this before the form loads, because the load handler copies its
    ''' Subject into Text2.
    ''' </summary>
    Public gAttachItemDocument As Object
    Private Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hDC As Long, ByVal lpStr As String, ByVal nCount As Long, ByVal lpRect As RECT, ByVal wFormat As Long) As Long
    Private Declare Function ClientToScreen Lib "user32.dll" (ByVal hWnd As Long, ByRef lpPoint As POINTAPI) As Long
    Private Declare Function GetCursorPos Lib "user32" (ByVal lpPoint As POINTAPI) As Long
    Private Declare Function ScreenToClient Lib "user32" (ByVal hWnd As Long, ByVal lpPoint As POINTAPI) As Long
    Private Sub List1_Click(sender As Object, e As EventArgs) Handles List1.Click

    End Sub

    Private Sub List1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles List1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Hides the form first, then runs the executable found under the Program Files (x86) folder,
    ''' passing the selected subject as its only argument. After that it closes and disposes the
    ''' form. On Error Resume Next lets each step run even if an earlier one fails.
    ''' </summary>
    Private Sub LoadDocument_Click(sender As Object, e As EventArgs) Handles LoadDocument.Click
        On Error Resume Next
        Me.Hide()
        Dim oAttachItem As Object
        oAttachItem = oOutlook.Session.GetFolderFromID(fid, sid)
        Dim oAttachDocument As Object
        Dim oAttachItemDoc As Object
        Dim sstr As String = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "\SalesOutlook\"
        ' Spaces become "~" so the subject stays a single command-line argument, for example "Q1
        ' Sales.xls" becomes "Q1~Sales.xls".
        Dim sstr1 As String = Replace(List1.SelectedItem, " ", "~")
        Shell(sstr & "ExcelDashBoard.exe " & sstr1, AppWinStyle.NormalFocus)
        oAttachDocument = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(oAttachDocument)
        oAttachItem = Nothing
        oAttachItemDoc = Nothing
        gAttachItemDocument = Nothing
        Me.Close()
        MyBase.Dispose()
    End Sub

    Private Sub frmDocument_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim ItemDocSubj As String
        Dim ItemDocHead As String
        Dim oItems As Object
        Dim itm As Object
        Dim Criteria As String
        Dim attachsSubjsDesc As Outlook.PropertyAccessor

        Dim regKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key, or creates it if it is missing. Any value that is absent
        ' comes back as Nothing, and Convert.ToString turns that into an empty string.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Text2.Text = gAttachItemDocument.Subject
        fid = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        sid = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        gFolderPath = Convert.ToString(regKey.GetValue("AccountProfileFolderName"))
        regKey.Close()
        Dim oFolder
        oFolder = oOutlook.Session.GetFolderFromID(fid, sid)

        Dim Subfolder As Object

        Subfolder = oFolder.folders("Reports")
        If Not (Subfolder Is Nothing) Then
            ' This DASL filter keeps messages whose subject contains ".xls", so ".xlsx" subjects
            ' also match. The sort that follows orders the list by subject.
            Criteria = "@SQL=(""urn:schemas:httpmail:subject"" Like '%.xls%')"
            oItems = Subfolder.Items.Restrict(Criteria)
            oItems.Sort("[Subject]")
            For Each itm In oItems
                attachsSubjsDesc = itm.PropertyAccessor
                ItemDocSubj = ""
                ItemDocHead = ""
                ItemDocSubj = itm.Subject
                ' The description comes from the document's Comments property. If that is empty,
                ' the DocParts property is used, and if both are empty a fixed placeholder is
                ' shown. Appending "" turns a Nothing result into an empty string.
                ItemDocHead = attachsSubjsDesc.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Comments/0x0000001F") & ""
                If ItemDocHead = "" Then
                    ItemDocHead = attachsSubjsDesc.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/DocParts/0x0000101F") & ""
                    If ItemDocHead = "" Then
                        ItemDocHead = "No Description Available"
                    End If
                End If
                ' Each message adds exactly one entry to each list, which keeps the indexes
                ' aligned across all three.
                Me.List1.Items.Add((ItemDocSubj & ""))
                Me.List2.Items.Add((ItemDocHead & ""))
                Me.List3.Items.Add(itm.EntryID)
                ' The item is discarded and its COM reference released inside the loop, so
                ' references to many messages are not held at once.
                itm.close(OlInspectorClose.olDiscard)
                System.Runtime.InteropServices.Marshal.ReleaseComObject(itm)
                itm = Nothing
                attachsSubjsDesc = Nothing
            Next
        Else
            MsgBox("SalesOutlook folder not available or not currently set!", MsgBoxStyle.Critical, "SalesOutlook")
        End If
        ' Selecting the first entry gives the load button a selection to use.
        If List1.Items.Count > 0 Then
            List1.SelectedIndex = 0
        Else
        End If
    End Sub

    ''' <summary>
    ''' Closes the form without running anything.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Hide()
        Me.Close()

        MyBase.Dispose()
    End Sub
    ''' <summary>
    ''' The Outlook application is taken from the add-in before InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        oOutlook = Globals.SalesOutlook_AddIn.Application
        gAppPath = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        InitializeComponent()
    End Sub

    Private Sub MapButton_Click(sender As Object, e As EventArgs) Handles MapButton.Click
        Dim sofs As New SalesOutlookFolderSettings
        Mapping.map(False)
    End Sub
    ''' <summary>
    ''' Layouts used by the user32 declarations above.
    ''' </summary>
    Private Structure POINTAPI
        Private X As Long
        Private Y As Long
    End Structure

    Private Structure RECT
        Private Left As Long
        Private Top As Long
        Private Right As Long
        Private Bottom As Long

    End Structure
End Class
