' Reacts to task changes in an Outlook folder watched through goTasks. The live handler,
' goTasks_ItemChange, turns items of the custom task class into plain IPM.Task items when the
' PlannerTask registry setting is "1", keeping their account, contact and opportunity user
' properties, and then passes every changed task to checkTaskItems. goTasksOLD reads its settings
' from the same per-user registry key. It files a note copy of a linked task into a Notes folder,
' copies the task into a shared global tasks folder through a Redemption session, and then deletes
' extra items that share its TaskID.
Imports MetroFramework
Imports System.Security.AccessControl
Imports Microsoft.Office.Interop.Outlook
Imports MadMilkman.Ini
Imports Microsoft.Win32

Partial Public Class SalesOutlook_AddIn

#Region "TaskEvents"

    ''' <summary>
    ''' Settings come from HKCU under the JalviLin options key, which CreateSubKey opens and creates
    ''' if it is absent. The key is closed before or at every Exit Sub in this routine.
    ''' </summary>
    Private Sub goTasksOLD(ByVal Item As TaskItem)
        Dim task As String
        ' With On Error Resume Next a failing statement is skipped and execution goes on, so a
        ' missing user property or folder leaves the target variable unset instead of stopping the
        ' routine; the Nothing checks below depend on this.
        On Error Resume Next
        Dim swkey As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin"
        Dim RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(swkey)

        ' For items of the custom task class, unless ConvertTaskToDefault has a value, the message
        ' class is switched to IPM.Task in memory; it is only persisted if the later Item.Save on
        ' the global-tasks path is reached.
        If Item.MessageClass = "IPM.Task.JalviLinTask" Then
            task = Convert.ToString(RegKey.GetValue("ConvertTaskToDefault", ""))

            If task = "" Then
                Dim acct As String = Item.UserProperties("Account Name").Value
                Dim cont As String = Item.UserProperties("Contact Name").Value
                Dim accountid As String = Item.UserProperties("AccountID").Value
                Dim contactid As String = Item.UserProperties("ContactID").Value
                Dim alignment As String = Item.UserProperties("Alignment").Value
                Dim accountmanager As String = Item.UserProperties("Account Manager").Value
                Dim team As String = Item.UserProperties("Team").Value
                Dim oppid As String = Item.UserProperties("OppID").Value
                Dim oppname As String = Item.UserProperties("Opportunity Name").Value
                Dim tasktype As Object = Item.UserProperties("Alignment").Value

                Item.MessageClass = "IPM.Task"
            End If
        End If

        If goTasks.Parent.UserDefinedProperties.Count = 0 Then RegKey.Close() : Exit Sub
        ' Records which task was handled and the hour, minute and second of its last modification
        ' in class-level fields.
        CurrentTaskID = Item.EntryID
        CurrentTaskHour = Hour(Item.LastModificationTime)
        CurrentTaskMin = Minute(Item.LastModificationTime)
        CurrentTaskSec = Second(Item.LastModificationTime)
        CurrentTaskSubject = Item.Subject

        Dim XFolder As Object
        Dim targetfolder As Object
        Dim CLItems As Object
        Dim pi As PostItem
        Dim waitForm As frmWait

        'Find out if we want global tasks
        task = Convert.ToString(RegKey.GetValue("EnableGlobalTasks"))
        ' A missing EnableGlobalTasks value reads as an empty string, which is not "0", so global
        ' filing stays on unless the value is exactly "0".
        If task = "0" Then RegKey.Close() : Exit Sub
        GlobalTask = True
        ' AccountProfileFolderID and JalviLinStoreID together locate the account profile folder.
        ' GlobalTasks names the sibling folder that receives task copies, and defaults to "Global
        ' Tasks" when unset.
        Dim exchg_id As String = Convert.ToString(RegKey.GetValue("AccountProfileFolderID"))
        Dim exchg_store As String = Convert.ToString(RegKey.GetValue("JalviLinStoreID"))
        Dim temp As String = Convert.ToString(RegKey.GetValue("GlobalTasks"))
        RegKey.Close()
        Dim dirOrig As String
        Dim dirLOG As String

        dirOrig = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"
        dirLOG = String.Format(dirOrig + "\JalviLin-GlobalTasks.log")

        If exchg_store = "" Then Exit Sub
        If temp = "" Then temp = "Global Tasks"

        If GlobalTask Then

            Dim ParentFolder As MAPIFolder
            ParentFolder = Item.Parent

            Dim accountAndContactIDs As String = ""

            ' Only tasks carrying an AccountID or ContactID are filed. Either one alone is enough,
            ' because both are joined and trimmed: AccountID "A1" with an empty ContactID gives
            ' "A1".
            accountAndContactIDs = Trim(Item.UserProperties("AccountID").Value & Item.UserProperties("ContactID").Value)
            If accountAndContactIDs <> "" Then

                XFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(exchg_id, exchg_store)

                If XFolder Is Nothing Then Exit Sub

                Dim NotesItem As Object = Item.BillingInformation

                Dim notesfoldercheck As String

                ' TypeName returns "Nothing" when the Notes lookup yields no object, so a profile
                ' folder without a Notes subfolder ends the routine here.
                notesfoldercheck = TypeName(XFolder.folders("Notes"))
                If notesfoldercheck = "Nothing" Then Exit Sub

                If XFolder.folders("Notes").UserDefinedProperties.Count = 0 Then
                    Exit Sub
                End If
                ' The note copies the task's linking properties, subject and RTF body. It stores
                ' the task's EntryID as NoteID and whoami as Original Sender, and is tagged Type
                ' "Task" with the current time.
                pi = XFolder.folders("Notes").items.add("IPM.Post.Note")
                pi.UserProperties("ContactID").Value = Item.UserProperties("ContactID").Value
                pi.UserProperties("NSAccountID").Value = Item.UserProperties("NSAccountID").Value
                pi.UserProperties("NSContactID").Value = Item.UserProperties("NSContactID").Value
                pi.UserProperties("AccountID").Value = Item.UserProperties("AccountID").Value
                pi.UserProperties("Contact Name").Value = Item.UserProperties("Contact Name").Value
                pi.UserProperties("Account Name").Value = Item.UserProperties("Account Name").Value
                pi.UserProperties("Alignment").Value = Item.UserProperties("Alignment").Value
                pi.UserProperties("Account Manager").Value = Item.UserProperties("Account Manager").Value
                pi.UserProperties("Team").Value = Item.UserProperties("Team").Value
                pi.UserProperties("NoteID").Value = Item.EntryID
                pi.UserProperties("Original Sender").Value = whoami
                pi.UserProperties("OppID").Value = Item.UserProperties("OppID").Value
                pi.UserProperties("Opportunity Name").Value = Item.UserProperties("Opportunity Name").Value

                pi.Subject = Item.Subject
                pi.RTFBody = Item.RTFBody
                pi.UserProperties("Type").Value = "Task"
                pi.UserProperties("Activity Date").Value = Now
                pi.Save()

                ' Writing TaskID onto the original lets the later Restrict calls find it and its
                ' copies. BillingInformation is stamped to mark the task as filed.
                Item.UserProperties("TaskID").Value = Item.EntryID
                Item.BillingInformation = "SO Auto Filed"
                Item.Save()

                ' The global tasks folder is looked up beside the profile folder, under the
                ' profile folder's parent.
                targetfolder = XFolder.Parent.Folders(temp)
                If TypeName(targetfolder) <> "Nothing" Then
                    waitForm = New frmWait
                    waitForm.Show()
                    waitForm.Label1.Text = "Updating Global Tasks "
                    waitForm.Label1.Refresh()

                    ' A Redemption session copies the stored message into the global folder. The
                    ' copy is then reopened through the Outlook session by its new EntryID so its
                    ' user properties can be set with the Outlook object model.
                    Dim redemptionSession As Redemption.RDOSession
                    redemptionSession = CreateObject("JalviLinOMG.RDOSession")
                    redemptionSession.Logon()

                    Dim redemptionFolder As Redemption.RDOFolder2
                    redemptionFolder = redemptionSession.GetFolderFromID(targetfolder.entryid, targetfolder.storeid)
                    Dim redemptionTask As Redemption.RDOTaskItem
                    Dim NewTask As TaskItem
                    redemptionTask = redemptionSession.GetMessageFromID(Item.EntryID, Item.Parent.storeid)

                    redemptionTask = redemptionTask.CopyTo(redemptionFolder)
                    NewTask = Application.Session.GetItemFromID(redemptionTask.EntryID)

                    ' Each property is added with AddToFolderFields True before values are copied,
                    ' so the copy has the fields even if it lacked them. TaskID on the copy points
                    ' back to the original's EntryID.
                    NewTask.UserProperties.Add("ContactID", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("AccountID", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("Contact Name", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("Account Name", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("Alignment", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("Account Manager", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("Team", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("OppID", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("Opportunity Name", OlUserPropertyType.olText, True)
                    NewTask.UserProperties.Add("TaskID", OlUserPropertyType.olText, True)
                    NewTask.UserProperties("ContactID").Value = Item.UserProperties("ContactID").Value
                    NewTask.UserProperties("AccountID").Value = Item.UserProperties("AccountID").Value
                    NewTask.UserProperties("Contact Name").Value = Item.UserProperties("Contact Name").Value
                    NewTask.UserProperties("Account Name").Value = Item.UserProperties("Account Name").Value
                    NewTask.UserProperties("Alignment").Value = Item.UserProperties("Alignment").Value
                    NewTask.UserProperties("Account Manager").Value = Item.UserProperties("Account Manager").Value
                    NewTask.UserProperties("Team").Value = Item.UserProperties("Team").Value
                    NewTask.UserProperties("OppID").Value = Item.UserProperties("OppID").Value
                    NewTask.UserProperties("Opportunity Name").Value = Item.UserProperties("Opportunity name").Value
                    NewTask.UserProperties("TaskID").Value = Item.EntryID
                    NewTask.Save()
                    redemptionTask = Nothing
                    redemptionFolder = Nothing
                    redemptionSession.Logoff()
                    redemptionSession = Nothing

                    waitForm.Close()

                    ' Duplicate cleanup: items sharing this TaskID are found in the source folder
                    ' and again in the global folder, and all but the first match in each are
                    ' deleted. Deletion runs from the highest index down so lower indexes stay
                    ' valid; with Count 3, items 3 and 2 are deleted and item 1 is kept.
                    If Item.UserProperties("TaskID").Value <> "" Then
                        Dim itemindex As Integer
                        CLItems = Item.Parent.Items.Restrict("[TaskID] = '" & Item.UserProperties.Find("TaskID").Value & "'")
                        If CLItems.Count > 1 Then
                            itemindex = CLItems.Count
                            While itemindex >= 1
                                ' This loop exits at index 1 and the second loop stops above 1, so
                                ' both keep exactly the first match.
                                If itemindex = 1 Then Exit While
                                CLItems.Item(itemindex).Delete()
                                itemindex = itemindex - 1
                            End While
                        End If
                        CLItems = Nothing

                        CLItems = targetfolder.Items.Restrict("[TaskID] = '" & Item.UserProperties.Find("TaskID").Value & "'")
                        If CLItems.Count > 1 Then
                            itemindex = CLItems.Count
                            While itemindex >= 2
                                CLItems.Item(itemindex).Delete()
                                itemindex = itemindex - 1
                            End While

                        End If

                    End If

                End If

            End If
        End If
        ' Reached only when no earlier Exit Sub fired. The minute field is then reset to the
        ' current minute, replacing the last-modified minute stored above.
        CurrentTaskMin = Minute(Now)
        XFolder = Nothing
        targetfolder = Nothing
        CLItems = Nothing
        pi = Nothing
    End Sub

    ''' <summary>
    ''' Handles ItemChange from goTasks and reads the same registry key as goTasksOLD.
    ''' </summary>
    Private Sub goTasks_ItemChange(ByVal Item As TaskItem) Handles goTasks.ItemChange

        ' A save inside this handler can raise ItemChange again. On that pass the class is already
        ' IPM.Task, so the conversion block is skipped.
        If Item.MessageClass = "IPM.Task.JalviLinTask" Then
            Dim swkey As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin"
            Dim RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(swkey)

            ' Property values are read into locals before the class changes, then re-added and
            ' written back after the first save. This way the converted item still carries its
            ' account, contact and opportunity data. Alignment is restored from tasktype, which
            ' holds the same Alignment value.
            If System.Convert.ToString(RegKey.GetValue("PlannerTask", "")) = "1" Then
                Dim acct As String = Item.UserProperties("Account Name").Value
                Dim cont As String = Item.UserProperties("Contact Name").Value
                Dim accountid As String = Item.UserProperties("AccountID").Value
                Dim contactid As String = Item.UserProperties("ContactID").Value
                Dim alignment As String = Item.UserProperties("Alignment").Value
                Dim accountmanager As String = Item.UserProperties("Account Manager").Value
                Dim team As String = Item.UserProperties("Team").Value
                Dim oppid As String = Item.UserProperties("OppID").Value
                Dim oppname As String = Item.UserProperties("Opportunity Name").Value
                Dim tasktype As Object = Item.UserProperties("Alignment").Value

                Item.MessageClass = "IPM.Task"
                Item.Save()

                Item.UserProperties.Add("ContactID", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("AccountID", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("Contact Name", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("Account Name", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("Alignment", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("Account Manager", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("Team", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("OppID", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("Opportunity Name", OlUserPropertyType.olText, True)
                Item.UserProperties.Add("TaskID", OlUserPropertyType.olText, True)
                Item.UserProperties("ContactID").Value = contactid
                Item.UserProperties("AccountID").Value = accountid
                Item.UserProperties("Contact Name").Value = cont
                Item.UserProperties("Account Name").Value = acct

                Item.UserProperties("Alignment").Value = tasktype
                Item.UserProperties("Account Manager").Value = accountmanager
                Item.UserProperties("Team").Value = team
                Item.UserProperties("OppID").Value = oppid
                Item.UserProperties("Opportunity Name").Value = oppname
                ' TaskID is set to the item's own EntryID, the same convention the global copies
                ' use.
                Item.UserProperties("TaskID").Value = Item.EntryID
                Item.Save()
                ' The class is set and saved once more after the properties are written.
                Item.MessageClass = "IPM.Task"
                Item.Save()
            End If
            RegKey.Close()

        End If


        ' Every changed task, whether converted or not, is passed to checkTaskItems.
        checkTaskItems(Item)
    End Sub

#End Region

End Class
