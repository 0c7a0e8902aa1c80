' Runs as an Outlook automation tool driven by its command line rather than as an interactive
' window. The constructor attaches to Outlook, splits the arguments on semicolons into myParam,
' and resolves the "Account Profiles" folder into HostFolder. It then dispatches on the first
' token to routines that show or add sticky-note alerts, copy property values from one item to
' matching items in every subfolder, clear account links before deleting an item, or open a report
' viewer. Every routine reads positional values from myParam and navigates from HostFolder, so
' both must be set before any of them runs. On Error Resume Next is used throughout, so a failed
' call leaves fields as Nothing instead of stopping the program.
Option Strict Off
Option Explicit On


Imports Mapi = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Outlook

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    Public MyViewer As frmDispRpt11
    Public safeFolder As Object
    ''' <summary>
    ''' Positional arguments. Index 0 names the function, and the meaning of later indexes depends
    ''' on that function; for example "Alerts;x;ContactID;C17" gives
    ''' {"Alerts","x","ContactID","C17"}.
    ''' </summary>
    Public myParam() As Object
    Private sobj As Object

    Private WithEvents olapp As Microsoft.Office.Interop.Outlook.Application = Nothing

    Private HostFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public myitem As Microsoft.Office.Interop.Outlook.PostItem
    Public omess As Microsoft.Office.Interop.Outlook.PostItem
    Public oMessCol As Microsoft.Office.Interop.Outlook.Items
    Public MyOLItem As Microsoft.Office.Interop.Outlook.PostItem
    Public MyOLItems As Microsoft.Office.Interop.Outlook.Items

    Public CDOFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public pfolder As Microsoft.Office.Interop.Outlook.MAPIFolder
    Public CheckPoint As String

    Public olversion As String
    Public SetDatabase As Boolean
    Public WhoAmI As String
    Public args() As String = New String(5) {}
    Public APFolderid As String
    Public storeid As String
    ''' <summary>
    ''' Read when the form is constructed; the "" argument is the default returned when the value
    ''' name is absent under an existing key.
    ''' </summary>
    Private OneDrivePath As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\Outlook\\Options\\SalesOutlook", "OneDrivePath", "")


    Private Const StickyColor As String = "{0E20060000000000C000000000000046}0x8B00"
    Private Const StickyWidth As String = "{0E20060000000000C000000000000046}0x8B02"
    Private Const StickyHeight As String = "{0E20060000000000C000000000000046}0x8B03"
    Private Const StickyLeft As String = "{0E20060000000000C000000000000046}0x8B04"
    Private Const StickyTop As String = "{0E20060000000000C000000000000046}0x8B05"

    Private components As System.ComponentModel.IContainer

    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long
    Private Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Long) As Long
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Long

    Public Sub New()

        ' With errors suppressed, a failed CreateObject leaves olapp as Nothing, and every later
        ' Outlook call silently does nothing.
        On Error Resume Next

        InitializeComponent()

        ' Outlook runs as a single instance, so this attaches to the one already running.
        olapp = Microsoft.VisualBasic.CreateObject("Outlook.Application")

        Me.Visible = False
        ' Count here is the character count of the argument string, so it is zero only when no
        ' arguments were passed at all.
        If Microsoft.VisualBasic.Command().Count = 0 Then
            MsgBox("Version 11.X: " & vbCr _
            & "SYNTAX: SalesOutlookUtility Function;EntryID;SearchID;CurrentID;NewID;Field1;Field2..." & vbCr _
            & "Function: Merge, Update, Realign, Delete, Startup, Help" _
            )
            ProgramEnd()
            End
        End If
        ' Quotes are removed before splitting, so a field that contains a semicolon shifts every
        ' later position by one.
        myParam = Split(Replace(Microsoft.VisualBasic.Command(), """", ""), ";")

        Dim i As Integer = 0

        ' HostFolder is resolved once here; Alerts, AddAlerts, UpdateItems, RecurseUpdate and
        ' Delete all start from it.
        APFolderid = GetFolderId("Account Profiles")
        storeid = GetStoreID()
        HostFolder = olapp.Session.GetFolderFromID(APFolderid, storeid)
        WhoAmI = GetUserName()


        ' Matching is exact and case-sensitive. Functions with empty cases, and unknown names,
        ' fall through to the hide-and-close steps below.
        Select Case myParam(0)
            Case "AutoCreateNote"
                AutomaticCreateNote(myParam(1))
            Case "Crystal"
                Dim myReportName As String = myParam(9)
                ' Needs at least eleven tokens; with fewer, the indexing error is swallowed and
                ' the statement is skipped, so no viewer opens.
                runReportC(myParam(1), myParam(2), myParam(3), myParam(4), myParam(5), myParam(6), myParam(7), myParam(8), myParam(9), myParam(10))
            Case "Front"
            Case "Merge"
                Merge()

            Case "Realign"
            Case "Update"
                UpdateItems()
            Case "Delete"
                Delete()
            Case "Startup"
            Case "Help"
            Case "ExcelReport"
                ExcelReport()
            Case "Alerts"
                Alerts()
            Case "AddAlerts"
                AddAlerts()
            Case "ContactSync"
            Case "FileInbox"
                ' Inbox filing runs before sent-items filing.
                FileInboxItems()
                FileSentItems()

        End Select

        Me.Hide()

        Me.Close()
        ProgramEnd()

    End Sub

    ''' <summary>
    ''' The viewer receives rpt as its report source and is shown modally, so the constructor waits
    ''' here until it is closed.
    ''' </summary>
    Public Sub runReportC(ByVal rpt As String, _
                             ByVal rName As String, _
                             ByVal ServerName As String, _
    Optional ByVal pKeyID As String = "", _
    Optional ByVal pID As String = "", _
    Optional ByVal pContactID As String = "", _
    Optional ByVal pOppID As String = "", _
    Optional ByVal pQualifyID As String = "", _
    Optional ByVal pPostToFolderPath As String = "", _
    Optional ByVal pMessageClassToPost As String = "")

        On Error Resume Next
        MyViewer = New frmDispRpt11
        MyViewer.CrystalReportViewer1.ReportSource = rpt

        MyViewer.ShowDialog()
    End Sub

    Private Sub Alerts()
        On Error Resume Next

        Dim i As Object
        Dim oFld As Object
        ' A failed lookup leaves oFld as Nothing rather than raising, which is why TypeName is
        ' compared with "Nothing" instead of the call being guarded.
        oFld = Me.HostFolder.Folders("Alerts")
        If TypeName(oFld) = "Nothing" Then
            oFld = Me.HostFolder.Folders("Sticky Notes")
        End If
        If TypeName(oFld) = "Nothing" Then
        Else
            ' myParam(2) chooses the filter field and myParam(3) supplies the value; "ContactID"
            ' filters on ContactID, and any other word filters on AccountID.
            If myParam(2) = "ContactID" Then
                MyOLItems = oFld.Items.Restrict("[ContactID] = '" & myParam(3) & "'")
            Else
                MyOLItems = oFld.Items.Restrict("[AccountID] = '" & myParam(3) & "'")
            End If
            ' Outlook Items collections are 1-based, so the loop runs from 1 to Count inclusive.
            For i = 1 To MyOLItems.Count
                MyOLItems.Item(i).Display()
            Next
        End If
        oFld = Nothing
        MyOLItems = Nothing
        ProgramEnd()
    End Sub
    Public Sub AddAlerts()
        On Error Resume Next

        Dim oFld As Microsoft.Office.Interop.Outlook.MAPIFolder = Nothing
        Dim oNote As Mapi.NoteItem
        oFld = Me.HostFolder.Folders("Alerts")
        If TypeName(oFld) = "Nothing" Then
            oFld = Me.HostFolder.Folders("Sticky Notes")
        End If
        If TypeName(oFld) <> "Nothing" Then
            'Add new note to folder, set properites, save and display.
            oNote = oFld.Items.Add("IPM.StickyNote")
            oNote.ItemProperties.Add("AccountID", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("AccountID").Value = myParam(1)
            oNote.ItemProperties.Add("Account Name", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("Account Name").Value = myParam(2)
            oNote.ItemProperties.Add("Account Manager", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("Account Manager").Value = myParam(3)
            oNote.ItemProperties.Add("Team", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("Team").Value = myParam(4)
            oNote.ItemProperties.Add("Alignment", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("Alignment").Value = myParam(5)
            oNote.ItemProperties.Add("ContactID", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("ContactID").Value = myParam(6)
            oNote.ItemProperties.Add("Contact Name", OlUserPropertyType.olText)
            oNote.ItemProperties.Item("Contact Name").Value = myParam(7)

            ' Saved before display so the note persists even if the window is closed without
            ' further edits.
            oNote.Save()

            oNote.Display(Type.Missing)
        End If
        oNote = Nothing
        ProgramEnd()
    End Sub

    Public Sub UpdateItems()
        On Error Resume Next

        ' myParam(1) is the entry ID of the source item. RecurseUpdate reads this item's user
        ' properties through the myitem field, so the item must be loaded first.
        myitem = olapp.Session.GetItemFromID(myParam(1), HostFolder.StoreID)

        If TypeName(myitem) = "Nothing" Then
            ProgramEnd()
            Exit Sub
        End If

        ' myParam(3) is the ID value that target items must carry to be updated.
        RecurseUpdate(myParam(3), HostFolder)
        myitem = Nothing
        ProgramEnd()
        Close()
        End

    End Sub

    ''' <summary>
    ''' Walks pfolder's subfolders depth-first. In each folder it restricts items to those whose
    ''' property named myParam(2) equals pNewID, copies the chosen properties from myitem, and
    ''' saves.
    ''' </summary>
    Public Sub RecurseUpdate(ByVal pNewID As String, ByRef pfolder As Mapi.MAPIFolder)
        On Error Resume Next

        If pNewID = "" Then Exit Sub
        Dim oFolder As Object
        Dim oMyFolder As Mapi.MAPIFolder
        Dim nMyFolder As Object
        Dim x As Long
        Dim sCustID As Object
        Dim n As Object
        Dim sProps As String = ""
        sProps = myParam(7)
        Dim pArray() As String
        ' With myParam(7) empty the list comes from myParam(5): "Team,Alignment" gives pArray
        ' {"Team","Alignment"}, UBound 1, so x runs 0 to 1. Otherwise the four account fields are
        ' used.
        If sProps = "" Then
            pArray = Split(myParam(5), ",")
        Else
            Dim UpdateProps As String = "Account Name,Account Manager,Team,Alignment"
            pArray = Split(UpdateProps, ",")
        End If

        For Each oFolder In pfolder.Folders
            If oFolder.Name = "Products" Then
            ElseIf oFolder.Name = "Notes History" Then
            ElseIf oFolder.Name = "Drop Downs" Then
            ElseIf oFolder.Name = "Reports" Then
            ElseIf oFolder.Name = "System Folder" Then
            ElseIf oFolder.Name = "SalesOutlook" Then
            ElseIf oFolder.Name <> myParam(4) Then 'Folder with same name as folder selected so no setup required.
                Dim Search As String
                Dim tItems As Mapi.Items
                Search = ""
                ' The DASL filter compares the named custom property given by myParam(2) with
                ' pNewID as a string.
                Search = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & myParam(2) & """ = '" & pNewID & "')"
                Err.Clear()
                tItems = oFolder.Items.Restrict(Search)
                If TypeName(tItems) = "Nothing" Then
                Else
                    For Each n In tItems
                        For x = 0 To UBound(pArray)
                            ' Lets the message loop run between property copies so the process
                            ' stays responsive during large updates.
                            System.Windows.Forms.Application.DoEvents()
                            ' Clearing before each pair of writes keeps a missing property on one
                            ' item from leaving a stale error for the checks below.
                            Err.Clear()

                            n.UserProperties(pArray(x)).Value = myitem.UserProperties(pArray(x)).Value
                            n.itemProperties(pArray(x)).Value = myitem.UserProperties(pArray(x)).Value
                        Next
                        ' The first eight characters, uppercased, identify contact folders (for
                        ' example "IPM.Contact" becomes "IPM.CONT"), whose items also get
                        ' CompanyName from Account Name.
                        Select Case UCase(Mid(oFolder.DefaultMessageClass, 1, 8))
                            Case "IPM.CONT"
                                n.CompanyName = myitem.UserProperties("Account Name").Value
                        End Select
                        Err.Clear()
                        n.Save()
                        If Err.Number <> 0 Then
                            MsgBox("Update failed in folder '" & oFolder.Name & "': " & Err.Description)
                            Err.Clear()
                        End If
                    Next
                End If
                ' Reports errors not already cleared, such as a failed Restrict on this folder.
                If Err.Number <> 0 Then 'Folder may be missing from Folder template or does not exists.Items count mismatch possible.So far fix is to recreate Folders.
                    MsgBox("Update failed in folder '" & oFolder.Name & "': " & Err.Description)
                    Err.Clear()
                End If
            End If
            ' Recursion happens for every subfolder, including the skipped names, so a skipped
            ' name excludes only that folder's own items and not its descendants.
            If oFolder.Folders.Count > 0 Then

                RecurseUpdate(pNewID, oFolder)
                nMyFolder = Nothing
            End If
        Next

        oMyFolder = Nothing
        CDOFolder = Nothing
        oMessCol = Nothing
        omess = Nothing
        oFolder = Nothing
        sCustID = Nothing
        nMyFolder = Nothing
        n = Nothing

    End Sub

    Public Sub Delete()
        'Delete items in all folders.
        On Error Resume Next

        MyOLItem = olapp.GetNamespace("MAPI").GetItemFromID(myParam(1), HostFolder.StoreID)

        ' vbYes must be chosen explicitly; any other answer ends without changes.
        Dim MsgResult As Int32 = MsgBox("Are you sure you want to delete '" & MyOLItem.Subject & "' and all subitems?", vbYesNo)

        If MsgResult <> vbYes Then
            ProgramEnd()
            Me.Close()
            Exit Sub
        End If
        'Find items based on ID and account
        oMessCol = HostFolder.Items.Restrict("[Account LocationID] = '" & myParam(3) & "'")

        Dim x As Integer
        Dim omessCnt As Integer
        omessCnt = oMessCol.Count

        ' Walking from the end keeps the remaining indexes valid if the restricted collection
        ' shrinks as each cleared item stops matching the filter.
        For x = (omessCnt) To 1 Step -1
            omess = oMessCol.Item(x)
            omess.UserProperties("Account LocationID").Value = ""
            omess.UserProperties("Account Parent").Value = ""
            omess.Save()
            omess = Nothing
        Next
        ' Subfolders are processed before the source item itself is deleted, so MyOLItem is still
        ' available until the last step.
        RecurseDelete(myParam(3), HostFolder)
        MyOLItem.Delete()
        ProgramEnd()

    End Sub
End Class
