' Drives the view-filter dialog of an Outlook add-in's folders by simulated keystrokes, so that
' one filter condition can be set on, or cleared from, a whole set of folders in one click. The
' constructor fills the value box from a per-user registry value, and both buttons read a folder
' ID and store ID from the same registry key to find the profile folder. Each button walks the
' sibling folders of the profile folder, skipping two by name, then the profile folder's own
' subfolders, skipping four. For each folder it makes that folder current in the active explorer
' and sends a fixed key script. The scripts depend on focus staying in Outlook and on the
' one-second pauses being long enough.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Public Class SetFilter

    Private Const MOUSEEVENTF_LEFTDOWN = &H2
    Private Const MOUSEEVENTF_RIGHTDOWN = &H8L
    Private Const MOUSEEVENTF_RIGHTUP = &H10L

    Private Declare Function SetCursorPos Lib "user32" ( _
      ByVal x As Long, ByVal Y As Long) As Long

    Private Declare Sub mouse_event Lib "user32" ( _
        ByVal dwFlags As Long, ByVal dx As Long, ByVal dy As Long,
        ByVal cButtons As Long, ByVal dwExtraInfo As Long)

    ''' <summary>
    ''' Blocks the UI thread for the given number of milliseconds, which gives Outlook time to open
    ''' a dialog before the next keys arrive.
    ''' </summary>
    Public Declare Sub Sleep Lib "kernel32" (ByVal milliseconds As Integer)

    ''' <summary>
    ''' Wraps each SendKeys special character in braces so it is typed literally, for example
    ''' "50%+(x)" becomes "50{%}{+}{(}x{)}" and "{a}" becomes "{{}a{}}".
    ''' </summary>
    Private Shared Function EscapeSendKeys(ByVal text As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(text, "[+^%~(){}\[\]]", "{$0}")
    End Function

    ''' <summary>
    ''' Prefills the filter value with the stored user name so the common case needs no typing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim SOUserTeam As RegistryKey
        Dim SOUserTeamStr As String
        ' CreateSubKey opens the key or creates it empty, so this never fails on a missing key.
        SOUserTeam = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ' A missing value gives Nothing, which Convert.ToString turns into an empty string,
        ' leaving the text box blank.
        SOUserTeamStr = Convert.ToString(SOUserTeam.GetValue("UserName"))
        SOUserTeam.Close()
        FilterText.Text = SOUserTeamStr

    End Sub

    ''' <summary>
    ''' Applies the condition FilterField equals FilterText to every folder the walk does not skip.
    ''' </summary>
    Private Sub SetFilters_Click(sender As Object, e As EventArgs) Handles SetFilters.Click
        Dim SOProfileFolder As RegistryKey
        Dim SOProfileFolderID As String
        Dim SOStoreID As String
        Dim ProfileFolder As Outlook.Folder

        SOProfileFolder = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ' Missing values become empty strings here, just as in the constructor.
        SOProfileFolderID = Convert.ToString(SOProfileFolder.GetValue("AccountProfileFolderID"))
        SOStoreID = Convert.ToString(SOProfileFolder.GetValue("SalesOutlookStoreID"))
        SOProfileFolder.Close()
        ' This runs before the On Error line, so a bad or empty ID raises an ordinary exception
        ' instead of reaching WalkFailed, and the form stays visible.
        ProfileFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(SOProfileFolderID, SOStoreID)

        ' From here on a failing step stops the walk, shows this form again and reports the
        ' error.
        On Error GoTo WalkFailed
        ' Hiding the form keeps it from taking focus, so the keystrokes reach the Outlook window.
        Me.Hide()
        Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder = ProfileFolder

        ' First pass: folders beside the profile folder under its parent, leaving out the two
        ' named here.
        For Each hFolder As Outlook.Folder In ProfileFolder.Parent.Folders
            Select Case hFolder.Name
                ' An empty branch skips these folders.
                Case "System Folder", "SalesOutlook"

                Case Else
                    Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder = hFolder
                    ' Lets the folder switch and the hide finish painting before keys are queued
                    ' against the new view.
                    Application.DoEvents()
                    Sleep(1000)  'sleeping for 1 second
                    ' Alt+O followed by P opens the dialog this script steers, and the pause gives
                    ' it time to appear.
                    SendKeys.Send("%(o)")
                    SendKeys.Send("p")
                    Sleep(1000)  'sleeping for 1 second
                    ' The parentheses apply Shift to the TAB inside them, so this is one Shift+Tab
                    ' back to the row of tabs.
                    SendKeys.Send("+({TAB})")
                    ' Contact folders need one more Right arrow than every other item type to
                    ' reach the same tab. The other types are kept as separate branches so one
                    ' offset can change without touching the rest.
                    Select Case hFolder.DefaultItemType
                        Case Outlook.OlItemType.olContactItem
                            SendKeys.Send("{Right 4}")
                        Case Outlook.OlItemType.olPostItem
                            SendKeys.Send("{Right 3}")
                        Case Outlook.OlItemType.olAppointmentItem
                            SendKeys.Send("{Right 3}")
                        Case Outlook.OlItemType.olTaskItem
                            SendKeys.Send("{Right 3}")
                        Case Outlook.OlItemType.olNoteItem
                            SendKeys.Send("{Right 3}")
                        Case Else
                            SendKeys.Send("{Right 3}")
                    End Select

                    SendKeys.Send("{TAB}")

                    ' From here the script moves to the condition fields, types the field name and
                    ' value two tabs apart, and closes the dialogs.
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)  'sleeping for 1 second
                    SendKeys.Send("+{TAB}")
                    SendKeys.Send("{Right 2}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    ' SendKeys treats characters such as + ^ % ~ ( ) { } as commands, so each of
                    ' them in a field name or value is wrapped in braces before sending.
                    SendKeys.Send(EscapeSendKeys(FilterField.Text))
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send(EscapeSendKeys(FilterText.Text))
                    ' Sends Enter three times.
                    SendKeys.Send("{ENTER 3}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    ' Flushes pending messages so the last Enter is handled before the next folder
                    ' becomes current.
                    Application.DoEvents()
                    Sleep(1000)
            End Select

        Next

        ' Second pass: the profile folder's own subfolders, leaving out the four named here.
        For Each Folder As Outlook.Folder In ProfileFolder.Folders
            Select Case Folder.Name
                Case "Drop Downs", "Reports", "Products", "Linked Items"

                Case Else
                    Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder = Folder
                    Application.DoEvents()
                    Sleep(1000)  'sleeping for 1 second
                    SendKeys.Send("%(o)")
                    SendKeys.Send("p")
                    Sleep(1000)  'sleeping for 1 second
                    SendKeys.Send("+({TAB})")
                    Select Case Folder.DefaultItemType
                        Case Outlook.OlItemType.olContactItem
                            SendKeys.Send("{Right 4}")
                        Case Outlook.OlItemType.olPostItem
                            SendKeys.Send("{Right 3}")
                        Case Outlook.OlItemType.olAppointmentItem
                            SendKeys.Send("{Right 3}")
                        Case Outlook.OlItemType.olTaskItem
                            SendKeys.Send("{Right 3}")
                        Case Outlook.OlItemType.olNoteItem
                            SendKeys.Send("{Right 3}")
                        Case Else
                            SendKeys.Send("{Right 3}")
                    End Select

                    SendKeys.Send("{TAB}")

                    SendKeys.Send("{ENTER}")

                    Sleep(1000)  'sleeping for 1 second
                    SendKeys.Send("+{TAB}")
                    SendKeys.Send("{Right 2}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send(EscapeSendKeys(FilterField.Text))
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send(EscapeSendKeys(FilterText.Text))
                    SendKeys.Send("{ENTER 3}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")

                    Application.DoEvents()
                    Sleep(1000)
            End Select

        Next
        Exit Sub
WalkFailed:
        Me.Show()
        MessageBox.Show("Setting the filters stopped: " & Err.Description)
    End Sub

    ''' <summary>
    ''' Runs the same two-pass walk but sends a script that types no text, so FilterField and
    ''' FilterText are ignored.
    ''' </summary>
    Private Sub ClearFilter_Click(sender As Object, e As EventArgs) Handles ClearFilter.Click
        Dim SOProfileFolder As RegistryKey
        Dim SOProfileFolderID As String
        Dim SOStoreID As String
        Dim ProfileFolder As Outlook.Folder

        SOProfileFolder = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOProfileFolderID = Convert.ToString(SOProfileFolder.GetValue("AccountProfileFolderID"))
        SOStoreID = Convert.ToString(SOProfileFolder.GetValue("SalesOutlookStoreID"))
        SOProfileFolder.Close()
        ProfileFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(SOProfileFolderID, SOStoreID)

        On Error GoTo WalkFailed
        Me.Hide()
        Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder = ProfileFolder

        ' Same skip list as the first pass of SetFilters_Click.
        For Each hFolder As Outlook.Folder In ProfileFolder.Parent.Folders
            Select Case hFolder.Name
                Case "System Folder", "SalesOutlook"

                Case Else
                    Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder = hFolder
                    Sleep(1000)
                    ' The letter inside braces sends that key, so this is Alt+O then P, as in the
                    ' set script.
                    SendKeys.Send("%{O}")
                    SendKeys.Send("{P}")
                    SendKeys.Send("+{TAB}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{Right}")
                    ' Three Right arrows for every type, plus a fourth for contact folders,
                    ' matching the 4-versus-3 split in the set script.
                    If (hFolder.DefaultItemType = Outlook.OlItemType.olContactItem) Then
                        SendKeys.Send("{Right}")
                    End If
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)
                    ' After the dialog opens, two Right arrows and four Tabs reach the button
                    ' pressed by the next Enter. The pauses between the Enter pairs give each
                    ' follow-up dialog time to open.
                    SendKeys.Send("+{TAB}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Application.DoEvents()
                    Sleep(1000)
            End Select

        Next

        ' Same folder set and order as the second pass of SetFilters_Click.
        For Each Folder As Outlook.Folder In ProfileFolder.Folders
            Select Case Folder.Name
                Case "Drop Downs", "Reports", "Products", "Linked Items"

                Case Else
                    Globals.SalesOutlook_AddIn.Application.ActiveExplorer().CurrentFolder = Folder
                    Sleep(1000)
                    SendKeys.Send("%{o}")
                    SendKeys.Send("{p}")
                    SendKeys.Send("+{TAB}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{Right}")
                    If (Folder.DefaultItemType = Outlook.OlItemType.olContactItem) Then
                        SendKeys.Send("{Right}")
                    End If
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)
                    SendKeys.Send("+{TAB}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{Right}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Sleep(1000)
                    SendKeys.Send("{TAB}")
                    SendKeys.Send("{ENTER}")
                    Application.DoEvents()
                    Sleep(1000)
            End Select
        Next
        Exit Sub
' Reached from any error after the On Error line. The rest of the walk is abandoned, the form
' comes back, and the error text is shown.
WalkFailed:
        Me.Show()
        MessageBox.Show("Clearing the filters stopped: " & Err.Description)
    End Sub

End Class
