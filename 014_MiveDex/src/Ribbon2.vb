' Defines the Outlook add-in's ribbon class, which hands Office its ribbon markup and receives
' control callbacks such as combo box changes, dropdown selection, toggles and a repurposed
' command. Alongside these it holds per-instance state for contact, task and appointment sync, a
' speech recognition engine, and links to Access, ADO and Redemption folders. Native user32 and
' kernel32 entry points are declared for window control and INI file access. The Shared members
' (app path, DAO database, ADOX catalog, wait form) hold one value for every instance of the
' class.
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Redemption
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Word
Imports System.Windows.Forms
Imports Microsoft
Imports System.Drawing
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports MetroFramework
Imports System.ComponentModel
Imports System.Data.Odbc
Imports Microsoft.Office.Tools.Outlook
Imports System.Data.SqlClient
Imports System.Speech.Synthesis
Imports ADODB
Imports adox

<System.Runtime.InteropServices.ComVisible(True)>
Partial Public Class Ribbon2
    Implements Microsoft.Office.Core.IRibbonExtensibility

    Public ado_tbl As ADOX.Table

    Public Shared gAppPath As String


    Public Shared db As Microsoft.Office.Interop.Access.Dao.Database
    Public tblLink As ADOX.Table
    Public prop As ADOX.Property
    Public col As ADOX.Column
    Public ado_rs As ADODB.Recordset
    Public ado_cnn As ADODB.Connection
    Public ado_rst As ADODB.Recordset


    Public Shared MyMessage As frmWait
    ''' <summary>
    ''' Created with each instance and separate from the Shared MyMessage form, so showing one has
    ''' no effect on the other.
    ''' </summary>
    Dim myform As New frmWait
    Dim formopen As Boolean = False

    'For ContactsSync
    Dim ContactSyncCopy As Integer = 0
    'for TaskSync
    Dim CurrentTaskID As String = ""
    Dim CurrentTaskSec As Integer
    Dim CurrentTaskMin As Integer
    Dim CurrentTaskHour As Integer
    Dim CurrentTaskSubject As String
    Dim CurrentTaskTime As Integer

    'For Appointments
    Dim CurrentApptID As String = ""
    Dim CurrentApptTime As Integer
    Dim CurrentApptMin As Integer

    Public messageid As String = ""

    Dim whoami As String
    Public gAppointmentID As String
    Public NoGCNeeded As Integer

    'Properties for SalesRecorder
    Dim SetDatabase As Boolean = True

    ''' <summary>
    ''' Built when the class is constructed, and WithEvents lets handlers in this class attach with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents recEngine As New Speech.Recognition.SpeechRecognitionEngine
    Public GlobalCalendar As Boolean
    Public GlobalTask As Boolean
    Private VoiceHostFolder As Outlook.Folder
    Private RDOVoiceFolder As RDOFolder
    Public WithEvents oAccess As Microsoft.Office.Interop.Access.Application
    Public gstrSOVersion As String

    Public FolderCount As Integer

    Public MyWindow As New frmWait

    Private Const USERPROP_FOLLOWUP_DATE As String = "AddFollowUpDate"

    Public Const CdoPR_NORMALIZED_SUBJECT As Integer = &HE1D001E

    Friend ribbon As IRibbonUI

    ''' <summary>
    ''' Blocks the calling thread for the given milliseconds, so calling it on Outlook's UI thread
    ''' freezes the window for that time.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal milliseconds As Integer)




#Region "Win32 API Entry Points"

#Region "Constants"
    ''' <summary>
    ''' Distinct bits that combine with Or; for example SWP_NOMOVE Or SWP_NOSIZE gives 3, which
    ''' keeps both position and size.
    ''' </summary>
    Public Const SWP_NOMOVE As Short = 2
    Public Const SWP_NOSIZE As Short = 1
    Public Const SWP_NOZORDER As Short = &H4
    Public Const SWP_SHOWWINDOW As Short = &H40
#End Region

    ''' <summary>
    ''' With SetLastError set, Marshal.GetLastWin32Error reports the failure cause when IntPtr.Zero
    ''' comes back because no window matched.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", SetLastError:=True)>
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function


    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function EnableWindow(ByVal hWnd As IntPtr, ByVal bEnable As Boolean) As Boolean
    End Function

    ''' <summary>
    ''' Posts the SW_ show command to the window's own thread and returns without waiting for it to
    ''' act.
    ''' </summary>
    Private Declare Auto Function ShowWindowAsync Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Boolean

    Private Const SW_SHOWMINIMIZED As Short = 2
    Private Const SW_SHOWMAXIMIZED As Short = 3
    Private Const SW_SHOWNORMAL As Short = 1

    ''' <summary>
    ''' Win32 requires WINDOWPLACEMENT.length to be set to the structure's size before this call.
    ''' </summary>
    Private Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As Integer, ByRef lpwndpl As WINDOWPLACEMENT) As Integer

    Private Declare Function SetWindowPlacement Lib "user32" (ByVal hwnd As Integer, ByRef lpwndpl As WINDOWPLACEMENT) As Integer

    Private Declare Function IsIconic Lib "user32" (ByVal hwnd As Long) As Long

    Public Declare Sub SwitchToThisWindow _
        Lib "user32.dll" (
        ByVal hWnd As IntPtr,
        ByVal fAltTab As Boolean)

    Declare Function SetActiveWindow Lib "user32.dll" _
        (ByVal hwnd As IntPtr) As IntPtr

#End Region


    ''' <summary>
    ''' ANSI form; the caller must pass a string already padded to nSize characters, and the return
    ''' value is how many characters were copied into it.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias _
"GetPrivateProfileStringA" (ByVal lpApplicationName As String,
                ByVal lpKeyName As String, ByVal lpDefault As String,
                ByVal lpReturnedString As String, ByVal nSize As Integer,
                ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Writes or replaces one key in the named INI section and returns nonzero on success.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias _
    "WritePrivateProfileStringA" (ByVal lpApplicationName As String,
    ByVal lpKeyName As String, ByVal lpString As String,
    ByVal lpFileName As String) As Integer

    Public Shared cat As New ADOX.Catalog

    ''' <summary>
    ''' The value 1 is the Win32 handle meaning the bottom of the z-order.
    ''' </summary>
    Private Shared ReadOnly HWND_BOTTOM As IntPtr = New IntPtr(1)

#Region "Structures"
    ''' <summary>
    ''' Fields are in the same order as the Win32 structure, so it can be passed ByRef to the
    ''' placement calls.
    ''' </summary>
    Structure WINDOWPLACEMENT
        Public length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As System.Drawing.Point
        Public ptMaxPosition As System.Drawing.Point
        Public rcNormalPosition As System.Drawing.Rectangle
    End Structure
#Region "New as of 05.18.01 for Upgrade Purposes"
#End Region
#End Region
#Region "Custom Properties"

#End Region

    ''' <summary>
    ''' Office calls this when the add-in loads; the same resource text is returned whatever
    ''' ribbonID is asked for.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        Return GetResourceText("MiveDex.Ribbon.xml")
    End Function

    ''' <summary>
    ''' Enabled is ByRef, so a value set here is what Office reads; the "NoteType" case assigns
    ''' nothing, leaving the incoming value as it is.
    ''' </summary>
    Public Sub ComboBox_OnGetEnabled(ByRef control As Microsoft.Office.Core.IRibbonControl, ByRef Enabled As Boolean)

        Select Case control.Id

            Case "NoteType"

        End Select
    End Sub

    ''' <summary>
    ''' MsgBox is modal, so the control Id dialog must be closed before the "NoteType" text dialog
    ''' appears.
    ''' </summary>
    Public Sub ComboBox_OnChange(ByRef control As Microsoft.Office.Core.IRibbonControl, ByRef Text As String)
        MsgBox(control.Id)

        Select Case control.Id

            Case "NoteType"
                MsgBox(Text)
        End Select
    End Sub

    ''' <summary>
    ''' Office passes the chosen item's id and its zero-based index.
    ''' </summary>
    Public Sub fncOnActionDrop(ByVal control As IRibbonControl,
                   ByVal selectedId As String,
                   ByVal selectedIndex As Integer)

    End Sub
    Public Sub changeRepurpose(ByVal control As Microsoft.Office.Core.IRibbonControl, ByVal pressed As Boolean)

        Select Case control.Id


        End Select


    End Sub

    ''' <summary>
    ''' Signature of a repurposed built-in command, where cancelDefault is the ByRef flag that tells
    ''' Office whether to run its own action.
    ''' </summary>
    Public Sub mySave(ByVal control As Microsoft.Office.Core.IRibbonControl, ByRef cancelDefault As Boolean)
        MsgBox("Clicked")

        Select Case control.Id

        End Select
    End Sub


End Class
