' Mirrors Outlook tasks linked to an account or contact into two shared places: a note in the
' Notes subfolder of a host folder, and a copy in a sibling folder named by the GlobalTasks
' registry value. checkTaskItems reads its switches, folder ID and store ID from a per-user
' registry key. It then finds or creates the note keyed by the task's EntryID, copies the task
' through a Redemption RDO session when no copy exists or the copy differs, and trims duplicates
' that share a TaskID. It reads and updates class-level fields such as goTasks, Hostfolder,
' GlobalTask, RunAwayTasks, whoami and the CurrentTask values. goTasks_ItemOLD replaces a
' planner-class task with a plain IPM.Task copy carrying the same linking fields.
Imports Microsoft.Win32
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.LocalServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.ComTypes
Imports System
Imports System.Type
Imports System.Reflection
Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports Newtonsoft.Json
Imports System.Net.WebRequestMethods
Imports Microsoft
Imports MadMilkman.Ini
Imports Microsoft.VisualBasic.FileIO
Imports MiveDex.Mapping
Imports System.Net.Mime.MediaTypeNames
Imports System.Diagnostics.Eventing
Imports System.Diagnostics

Partial Public Class SalesOutlook_AddIn

    ''' <summary>
    ''' Turns a planner task (class IPM.Task.JalviLinTask) into an ordinary task when the
    ''' PlannerTask registry value is "1", keeping its account, contact and opportunity fields.
    ''' </summary>
    Private Sub goTasks_ItemOLD(Item As TaskItem)
        ' Only items whose class matches exactly are converted; every other task falls straight
        ' through untouched.
        If Item.MessageClass = "IPM.Task.JalviLinTask" Then
            ' CreateSubKey opens the key and creates it if it is absent, so the read below does
            ' not fail on a missing key; a missing PlannerTask value comes back as the
            ' empty-string default and leaves the task alone.
            Dim SOTasks As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            Dim Planner As Object
            Planner = SOTasks.GetValue("PlannerTask", "")
            SOTasks.Close()
            If Convert.ToString(Planner) = "1" Then
                Dim Account As String
                Dim Contact As String
                Dim AccountID As String
                Dim ContactID As String
                Dim Alignment As String
                Dim AccountManager As String
                Dim AccountTeam As String
                Dim OppID As String
                Dim OppSubject As String
                Dim Temp As Object

                ' All linking fields are read before the message class changes, because the item
                ' is deleted at the end and only these captured values reach the copy.
                Account = Item.UserProperties.Item("Account Name").Value
                Contact = Item.UserProperties.Item("Contact Name").Value
                AccountID = Item.UserProperties.Item("AccountID").Value
                ContactID = Item.UserProperties.Item("ContactID").Value
                Alignment = Item.UserProperties.Item("Alignment").Value
                AccountManager = Item.UserProperties.Item("Account Manager").Value
                AccountTeam = Item.UserProperties.Item("Team").Value
                OppID = Item.UserProperties.Item("OppID").Value
                OppSubject = Item.UserProperties.Item("Opportunity Name").Value

                ' Alignment is read a second time into an Object, and it is this untyped value,
                ' not the Alignment string, that is written to the copy.
                Temp = Item.UserProperties.Item("Alignment").Value

                ' The class is changed and saved before copying so that Copy below produces an
                ' ordinary task rather than another planner task.
                Item.MessageClass = "IPM.Task"
                Item.Save()

                ' Each field is declared on the copy with AddToFolderFields set to True, so it
                ' also becomes a folder field, and the values captured above are then written
                ' back.
                Dim NewFollowupItem As TaskItem = Item.Copy()
                NewFollowupItem.UserProperties.Add("ContactID", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("AccountID", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("Contact Name", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("Account Name", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("Alignment", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("Account Manager", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("Team", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("OppID", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("Opportunity Name", OlUserPropertyType.olText, True, Type.Missing)
                NewFollowupItem.UserProperties.Add("TaskID", OlUserPropertyType.olText, True, Type.Missing)

                NewFollowupItem.UserProperties.Item("ContactID").Value = ContactID
                NewFollowupItem.UserProperties.Item("AccountID").Value = AccountID
                NewFollowupItem.UserProperties.Item("Contact Name").Value = Contact
                NewFollowupItem.UserProperties.Item("Account Name").Value = Account
                NewFollowupItem.UserProperties.Item("Alignment").Value = Temp
                NewFollowupItem.UserProperties.Item("Account Manager").Value = AccountManager
                NewFollowupItem.UserProperties.Item("Team").Value = AccountTeam
                NewFollowupItem.UserProperties.Item("OppID").Value = OppID
                NewFollowupItem.UserProperties.Item("Opportunity Name").Value = OppSubject
                ' The first Save gives the copy an EntryID; the second stores that EntryID as the
                ' copy's own TaskID, the key checkTaskItems uses to match copies in the global
                ' folder.
                NewFollowupItem.Save()
                NewFollowupItem.UserProperties.Item("TaskID").Value = NewFollowupItem.EntryID
                NewFollowupItem.Save()

                ' Deleting the converted original leaves only the copy, so the task ends up under
                ' a new EntryID.
                Item.Delete()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns without syncing unless the task has at least two user properties, global tasks are
    ''' not switched off, the host folder and its Notes folder are found and the task carries an
    ''' AccountID or ContactID. A task sitting in a folder named like the global folder is skipped,
    ''' so copies already there are not mirrored again.
    ''' </summary>
    Public Sub checkTaskItems(ByVal item As TaskItem)
        ' With On Error Resume Next, any failing COM call, such as reading a user property the
        ' task lacks, is passed over and execution continues at the next statement, so a partial
        ' sync raises nothing to the caller.
        On Error Resume Next

        If item.UserProperties.Count < 2 Then
            Exit Sub
        End If
        ' The log goes to JalviLin-ItemChange.log under %APPDATA%\JalviLin; AppendAllText creates
        ' the file but not the folder.
        Dim Path = Environment.GetEnvironmentVariable("APPDATA")
        Dim SOPath As String = Path & "\JalviLin"
        Dim Path2 = String.Format(SOPath & "\JalviLin-ItemChange.log")
        ' Two lines are appended on every call that passes the property count check: a start
        ' marker and the task subject with the time. Both come before the checks below, so calls
        ' that end up syncing nothing are still logged.
        System.IO.File.AppendAllText(Path2, $"Tasks Change Log Started-- {DateTime.Now}{Environment.NewLine}")
        System.IO.File.AppendAllText(Path2, item.Subject & " -- " & $"{DateTime.Now}{Environment.NewLine}")
        ' goTasks.Parent is the folder being watched; when it has no user-defined folder fields,
        ' nothing is synced.
        If goTasks.Parent.UserDefinedProperties.Count = 0 Then Exit Sub
        ' RunAwayTasks counts runs past this point, and nothing in this method lowers it. Starting
        ' from 0, the sync body runs for values 0 through 30, which is 31 runs, and every later
        ' call stops here after logging.
        If RunAwayTasks > 30 Then
            Exit Sub
        End If
        RunAwayTasks = RunAwayTasks + 1
        Dim WaitForm As New frmWait
        Dim SOTasks As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim GlobalToggle As String
        Dim StoreID As String
        Dim objItems As Outlook.Items
        Dim PostNote As Outlook.PostItem
        Dim GlobalFolderObjOLD As Object
        Dim RootFolder As Object
        Dim GlobalFolderObj As Object
        ' An EnableGlobalTasks value of exactly "0" switches the sync off; a missing value reads
        ' as the empty string and leaves it on.
        GlobalToggle = Convert.ToString(SOTasks.GetValue("EnableGlobalTasks"))
        If GlobalToggle = "0" Then SOTasks.Close() : Exit Sub
        Dim AccountProfileID As String
        AccountProfileID = Convert.ToString(SOTasks.GetValue("AccountProfileFolderID"))

        ' The store ID and the AccountProfileFolderID entry ID together locate the host folder;
        ' without a store ID there is nowhere to file notes.
        StoreID = Convert.ToString(SOTasks.GetValue("JalviLinStoreID"))
        If StoreID = "" Then
            SOTasks.Close()
            Exit Sub
        End If

        ' GlobalToggle is reused here for the name of the global tasks folder, defaulting below to
        ' "Global Tasks" when the value is missing or empty.
        GlobalToggle = Convert.ToString(SOTasks.GetValue("GlobalTasks"))
        SOTasks.Close()
        Hostfolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(AccountProfileID, StoreID)
        If Hostfolder Is Nothing Then
            Exit Sub
        End If
        ' GlobalTask is set just before it is tested, so the block below always runs once the host
        ' folder has been found.
        GlobalTask = True

        If GlobalTask Then
            If GlobalToggle = "" Then
                GlobalToggle = "Global Tasks"
            End If
            Dim tmpfol As MAPIFolder
            tmpfol = item.Parent
            ' Mid takes the first 8 characters, so any class beginning with IPM.Task qualifies,
            ' for example IPM.Task.JalviLinTask.
            If (Mid(item.MessageClass, 1, 8) = "IPM.Task") And tmpfol.Name <> GlobalToggle Then
                Dim Temp As String = ""
                ' Concatenating both IDs and trimming means the task counts as linked when either
                ' one is non-blank; with both blank the task is left alone.
                Temp = Trim(item.UserProperties("AccountID").Value & item.UserProperties("ContactID").Value)
                If Temp <> "" Then
                    Dim notes As PostItem
                    If TypeName(Hostfolder.Folders.Item("Notes")) = "Nothing" Then
                        Exit Sub
                    End If

                    If Hostfolder.Folders.Item("Notes").UserDefinedProperties.Count = 0 Then
                        Exit Sub
                    End If

                    ' Notes are tied to tasks through NoteID, which holds the task's EntryID, so
                    ' this lookup yields at most one note per task.
                    notes = Hostfolder.Folders.Item("Notes").Items.Find("[NoteID] ='" & item.EntryID & "'")

                    If TypeName(notes) = "Nothing" Then
                        ' A new note receives the task's linking fields, subject and RTF body. It
                        ' is stamped with the current user from whoami, the type "Task" and the
                        ' current time.
                        notes = Hostfolder.Folders.Item("Notes").Items.Add("IPM.Post.Note")
                        notes.UserProperties("ContactID").Value = item.UserProperties("ContactID").Value
                        notes.UserProperties("AccountID").Value = item.UserProperties("AccountID").Value
                        notes.UserProperties("Contact Name").Value = item.UserProperties("Contact Name").Value
                        notes.UserProperties("Account Name").Value = item.UserProperties("Account Name").Value
                        notes.UserProperties("Alignment").Value = item.UserProperties("Alignment").Value
                        notes.UserProperties("Account Manager").Value = item.UserProperties("Account Manager").Value
                        notes.UserProperties("Team").Value = item.UserProperties("Team").Value
                        notes.UserProperties("NoteID").Value = item.EntryID
                        notes.UserProperties("OppID").Value = item.UserProperties.Item("OppID").Value
                        notes.UserProperties.Item("Opportunity Name").Value = item.UserProperties.Item("Opportunity Name").Value
                        notes.Subject = item.Subject
                        notes.RTFBody = item.RTFBody
                        notes.UserProperties.Item("Original Sender").Value = whoami
                        notes.UserProperties.Item("Type").Value = "Task"
                        notes.UserProperties.Item("Activity Date").Value = Now
                        notes.UserProperties.Item("NSAccountID").Value = item.UserProperties.Item("NSAccountID").Value
                        notes.UserProperties.Item("NSContactID").Value = item.UserProperties.Item("NSContactID").Value
                        notes.Save()

                        ' Once the note is filed, the task receives a TaskID equal to its own
                        ' EntryID and a billing marker, then is saved; TaskID is the key the
                        ' global copy is matched on below.
                        item.UserProperties.Add("TaskID", OlUserPropertyType.olText)
                        item.UserProperties.Item("TaskID").Value = item.EntryID
                        item.BillingInformation = "SO Auto Filed"
                        item.Save()
                    Else
                        ' An existing note is refreshed from the task on every run, overwriting
                        ' its subject, body, linking fields and activity date.
                        notes.Subject = item.Subject
                        notes.RTFBody = item.RTFBody
                        notes.UserProperties.Item("Activity Date").Value = Now
                        notes.UserProperties.Item("OppID").Value = item.UserProperties("OppID").Value
                        notes.UserProperties.Item("Opportunity Name").Value = item.UserProperties("Opportunity Name").Value
                        notes.UserProperties.Item("ContactID").Value = item.UserProperties("ContactID").Value
                        notes.UserProperties.Item("AccountID").Value = item.UserProperties("AccountID").Value
                        notes.UserProperties.Item("Contact Name").Value = item.UserProperties("Contact Name").Value
                        notes.UserProperties.Item("Account Name").Value = item.UserProperties("Account Name").Value
                        notes.UserProperties.Item("Alignment").Value = item.UserProperties("Alignment").Value
                        notes.UserProperties.Item("Account Manager").Value = item.UserProperties("Account Manager").Value
                        notes.UserProperties.Item("Team").Value = item.UserProperties("Team").Value
                        notes.UserProperties.Item("OppID").Value = item.UserProperties("OppID").Value
                        notes.UserProperties.Item("Opportunity Name").Value = item.UserProperties("Opportunity Name").Value
                        notes.UserProperties.Item("NSAccountID").Value = item.UserProperties("NSAccountID").Value
                        notes.UserProperties.Item("NSContactID").Value = item.UserProperties("NSContactID").Value
                        notes.Save()
                    End If
                    ' The global folder is looked up by name among the host folder's siblings
                    ' under the same parent.
                    GlobalFolderObj = Hostfolder.Parent.Folders(GlobalToggle)

                    If TypeName(GlobalFolderObj) <> "Nothing" Then
                        Dim tmpString As String
                        tmpString = ""
                        tmpString = item.EntryID

                        If tmpString <> "" Then
                            Dim Append As Boolean = False
                            Dim sFilter As String
                            objItems = Nothing

                            ' The DASL filter reaches the TaskID user property through the
                            ' public-strings namespace Outlook uses for named user properties. It
                            ' keeps only items whose mileage property is empty, so copies with
                            ' mileage set are never matched or deleted here.
                            sFilter = "@SQL=(" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/TaskID" & Chr(34) & " = '" & item.UserProperties("TaskID").Value & "' AND " & Chr(34) & "http://schemas.microsoft.com/exchange/mileage" & Chr(34) & " IS NULL)"
                            objItems = GlobalFolderObj.Items.Restrict(sFilter)
                            ' With no matching copy, the task is copied into the global folder
                            ' through a fresh Redemption RDO session created from the ProgID
                            ' JalviLinOMG.RDOSession. Control then jumps to Skip, past the
                            ' duplicate cleanup and the GlobalTask reset.
                            If objItems.Count = 0 Then
                                Dim objRDOSession As Redemption.RDOSession
                                objRDOSession = CreateObject("JalviLinOMG.RDOSession")
                                objRDOSession.Logon()
                                Dim GFolder As Redemption.RDOFolder2
                                GFolder = objRDOSession.GetFolderFromID(GlobalFolderObj.entryid, GlobalFolderObj.storeid)
                                Dim redemptionTask As Redemption.RDOTaskItem

                                redemptionTask = objRDOSession.GetMessageFromID(item.EntryID, item.Parent.storeid)
                                redemptionTask.CopyTo(GFolder)
                                redemptionTask = Nothing
                                GFolder = Nothing
                                objRDOSession.Logoff()
                                objRDOSession = Nothing

                                GoTo Skip
                            End If
                            ' Otherwise the first match is compared field by field. A difference
                            ' in subject, RTF body read as Windows-1252 text, due date,
                            ' completion, percent complete, start date or owner marks the copy as
                            ' stale.
                            If item.Subject <> objItems.Item(1).subject Then
                                Append = True
                            End If
                            If System.Text.Encoding.GetEncoding(1252).GetString(item.RTFBody) <> System.Text.Encoding.GetEncoding(1252).GetString(objItems.Item(1).RTFBody) Then
                                Append = True
                            End If
                            If TypeName(item.DueDate) = "Nothing" Then
                                Append = True
                            End If
                            If item.DueDate <> objItems.Item(1).DueDate Then
                                Append = True
                            End If
                            If item.Complete <> objItems.Item(1).Complete Then
                                Append = True
                            End If
                            If item.PercentComplete <> objItems.Item(1).PercentComplete Then
                                Append = True
                            End If
                            If item.StartDate <> objItems.Item(1).StartDate Then
                                Append = True
                            End If
                            If item.Owner <> objItems.Item(1).Owner Then
                                Append = True
                            End If
                            If Append = True Then
                                If objItems.Count > 0 Then
                                    Dim index As Integer
                                    ' Stale copies are deleted from the last index down to 1,
                                    ' because deleting from an Outlook Items collection shifts
                                    ' later items down and a forward loop would skip entries; a
                                    ' fresh copy is then made the same way as above.
                                    For index = objItems.Count To 1 Step -1
                                        objItems.Item(index).Delete()
                                    Next
                                End If
                                Dim objRDOSession As Redemption.RDOSession
                                objRDOSession = CreateObject("JalviLinOMG.RDOSession")
                                objRDOSession.Logon()
                                Dim GFolder As Redemption.RDOFolder2
                                GFolder = objRDOSession.GetFolderFromID(GlobalFolderObj.entryid, GlobalFolderObj.storeid)
                                Dim redemptionTask As Redemption.RDOTaskItem

                                redemptionTask = objRDOSession.GetMessageFromID(item.EntryID, item.Parent.storeid)
                                redemptionTask.CopyTo(GFolder)
                                redemptionTask = Nothing
                                GFolder = Nothing
                                objRDOSession.Logoff()
                                objRDOSession = Nothing
                            End If
                            Append = False
                            objItems = Nothing
                            objItems = Nothing
                        End If
                        WaitForm.Hide()

                        ' Runs only when the task has a TaskID; copies sharing that TaskID, first
                        ' in the task's own folder and then in the global folder, are trimmed by
                        ' keeping item 1 and deleting the rest from the end.
                        If item.UserProperties("TaskID").Value <> "" Then
                            objItems = Nothing
                            objItems = item.Parent.Items.Restrict("[TaskID] = '" & item.UserProperties.Find("TaskID").Value & "'")

                            ' In the task's own folder, trimming starts only above two matches:
                            ' with 4 matches, items 4, 3 and 2 are deleted, while with exactly 2
                            ' nothing is.
                            If objItems.Count > 2 Then
                                Dim bdown As Integer
                                For bdown = objItems.Count To 2 Step -1
                                    If bdown = 1 Then Exit For
                                    objItems.Item(bdown).Delete()
                                Next bdown
                            End If

                            objItems = Nothing
                            objItems = GlobalFolderObj.Items.Restrict("[TaskID] = '" & item.UserProperties("TaskID").Value & "'")

                            ' In the global folder, trimming starts above one match: with 3
                            ' copies, items 3 and 2 are deleted and one remains.
                            If objItems.Count > 1 Then
                                Dim bdown As Integer
                                For bdown = objItems.Count To 2 Step -1
                                    If bdown = 1 Then Exit For
                                    objItems.Item(bdown).Delete()
                                Next bdown
                            End If
                            objItems = Nothing
                        End If
                    End If
                End If
            End If
            GlobalTask = False

Skip:
        End If


        ' Shared fields record the last handled task: hour, minute and second come from its
        ' modified time.
        CurrentTaskHour = Hour(item.LastModificationTime)
        CurrentTaskMin = Minute(item.LastModificationTime)
        CurrentTaskSec = Second(item.LastModificationTime)
        CurrentTaskSubject = item.Subject

NextBad:

        ' Releases the COM references still held; the TypeName check skips variables that are
        ' Nothing, and every variable is then cleared so no reference outlives the call.
        If (TypeName(RootFolder) <> "Nothing") Then
            ReleaseComObject(RootFolder)
        End If
        If (TypeName(objItems) <> "Nothing") Then
            ReleaseComObject(objItems)
        End If
        If (TypeName(GlobalFolderObjOLD) <> "Nothing") Then
            ReleaseComObject(GlobalFolderObjOLD)
        End If
        RootFolder = Nothing
        objItems = Nothing
        GlobalFolderObjOLD = Nothing
        GlobalFolderObj = Nothing
        PostNote = Nothing

    End Sub

End Class
