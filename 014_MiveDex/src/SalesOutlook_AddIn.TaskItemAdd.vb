' Handles each task item added to the folder watched by goTasks. A task whose message class is the
' custom task class is rebuilt as a standard task that carries the same user properties, and the
' original is deleted. Other tasks, when the registry settings allow it, are filed as a note in
' the account folder's Notes subfolder and marked as auto-filed. Each such task is then copied
' through a Redemption RDO session into a sibling global tasks folder, where duplicates that share
' its TaskID are pruned. The handler records the task's EntryID and time parts in the shared
' CurrentTask fields and sets the GlobalTask flag.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports MetroFramework
Imports System.Threading
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon
Imports MadMilkman
Imports Redemption

Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Private Sub goTasks_ItemAdd(Item As Object) Handles goTasks.ItemAdd
        ' Any failing statement is skipped and execution continues with the next one, so later
        ' steps may run with unset values.
        On Error Resume Next
        Dim regSettings As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key or creates it if absent, and the key is closed before every
        ' Exit Sub that follows.
        regSettings = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim settingValue As String
        Dim globalTasksFolder As Object
        Dim accountFolder As Object
        Dim X As Integer
        Dim ItemToRemove As Object
        If Item.MessageClass = "IPM.Task.SalesOutlookTask" Then
            ' Only an empty or missing ConvertTaskToDefault value triggers the conversion; any
            ' other value skips to the filing path.
            settingValue = Convert.ToString(regSettings.GetValue("ConvertTaskToDefault", ""))
            If settingValue = "" Then
                ' The custom field values are read before the message class changes, so they can
                ' be written onto the copy.
                Dim accountName As String = Item.UserProperties("Account Name").Value
                Dim contactName As String = Item.UserProperties("Contact Name").Value
                Dim accountID As String = Item.UserProperties("AccountID").Value
                Dim contactID As String = Item.UserProperties("ContactID").Value
                Dim Alignment As String = Item.UserProperties("Alignment").Value
                Dim AccountManager As String = Item.UserProperties("Account Manager").Value
                Dim Team As String = Item.UserProperties("Team").Value
                Dim OppID As String = Item.UserProperties("OppID").Value
                Dim OppName As String = Item.UserProperties("Opportunity Name").Value
                Dim AlignmentValue As Object = Item.UserProperties("Alignment").Value
                ' The class is changed and saved before copying, so Copy produces a plain IPM.Task
                ' in the same folder that can reach this handler again and take the filing path.
                Item.MessageClass = "IPM.Task"
                Item.Save()
                Dim newItem As Outlook.TaskItem
                newItem = Item.Copy
                ' Each field is added with AddToFolderFields set to True, so it also becomes a
                ' folder field, before any value is assigned.
                newItem.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties.Add("TaskID", Outlook.OlUserPropertyType.olText, True)
                newItem.UserProperties("ContactID").Value = contactID
                newItem.UserProperties("AccountID").Value = accountID
                newItem.UserProperties("Contact Name").Value = contactName
                newItem.UserProperties("Account Name").Value = accountName
                newItem.UserProperties("Alignment").Value = AlignmentValue
                newItem.UserProperties("Account Manager").Value = AccountManager
                newItem.UserProperties("Team").Value = Team
                newItem.UserProperties("OppID").Value = OppID
                newItem.UserProperties("Opportunity Name").Value = OppName
                newItem.Save()
                ' EntryID is only assigned by the first Save, so TaskID is filled afterwards and a
                ' second Save stores it.
                newItem.UserProperties("TaskID").Value = newItem.EntryID
                newItem.Save()
                ' The custom-class original is removed, which leaves only the converted copy.
                Item.Delete()
                regSettings.Close()
                Exit Sub
            End If
        End If

        ' Filing is skipped when the watched folder's parent defines no custom fields.
        If goTasks.Parent.UserDefinedProperties.Count = 0 Then regSettings.Close() : Exit Sub

        ' These shared fields record which task was last handled; CurrentTaskMin is overwritten
        ' with the current minute at the end.
        CurrentTaskID = Item.EntryID
        CurrentTaskHour = Hour(Item.LastModificationTime)
        CurrentTaskMin = Minute(Item.LastModificationTime)
        CurrentTaskSec = Second(Item.LastModificationTime)
        CurrentTaskSubject = Item.subject
        Dim WaitForm As frmWait


        'check to see if setting to add any global tasks as notes has been enabled
        settingValue = Convert.ToString(regSettings.GetValue("EnableGlobalTasks"))
        ' Only an explicit "0" disables filing, so a missing EnableGlobalTasks value still
        ' proceeds.
        If settingValue = "0" Then regSettings.Close() : Exit Sub
        GlobalTask = True
        Dim strAccountFolderID As String = Convert.ToString(regSettings.GetValue("AccountProfileFolderID"))
        Dim strStoreID2 As String = Convert.ToString(regSettings.GetValue("SalesOutlookStoreID"))
        settingValue = Convert.ToString(regSettings.GetValue("GlobalTasks"))
        regSettings.Close()
        Dim strAppPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim strGlobalTasksLogPath As String = String.Format(strAppPath & "\SalesOutlook-GlobalTasks.log")
        ' Without a stored store ID, GetFolderFromID cannot be called.
        If strStoreID2 = "" Then Exit Sub
        ' The global tasks folder name defaults to "Global Tasks" when no name is configured.
        If settingValue = "" Then settingValue = "Global Tasks"


        Dim accounts As Outlook.MAPIFolder
        Dim objNote As Outlook.PostItem
        If GlobalTask Then
            accounts = Item.Parent
            Dim acctID As String = ""
            ' The account and contact IDs are concatenated, so the task is filed if either one is
            ' set. Example: "" and "C7" give "C7".
            acctID = Trim(Item.UserProperties("AccountID").Value & Item.UserProperties("ContactID").Value)
            If acctID <> "" Then

                accountFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strAccountFolderID, strStoreID2)
                If accountFolder Is Nothing Then Exit Sub
                Dim BillingInfoCheck As String = Item.BillingInformation
                ' Filing stops when the Notes subfolder lookup yields Nothing.
                Select Case TypeName(accountFolder.folders("Notes"))
                    Case "Nothing"
                        Exit Sub
                End Select

                ' The note's user properties are indexed by name below, so the Notes folder must
                ' define custom fields.
                If accountFolder.folders("Notes").UserDefinedProperties.Count = 0 Then Exit Sub

                ' The note copies the task's account, contact, alignment and opportunity fields,
                ' and the task's EntryID is stored as NoteID to link the two.
                objNote = accountFolder.folders("Notes").items.add("IPM.Post.Note")
                objNote.UserProperties("ContactID").Value = Item.UserProperties("ContactID").Value
                objNote.UserProperties("NSAccountID").Value = Item.UserProperties("NSAccountID").Value
                objNote.UserProperties("NSContactID").Value = Item.UserProperties("NSContactID").Value
                objNote.UserProperties("AccountID").Value = Item.UserProperties("AccountID").Value
                objNote.UserProperties("Contact Name").Value = Item.UserProperties("Contact Name").Value
                objNote.UserProperties("Account Name").Value = Item.UserProperties("Account Name").Value
                objNote.UserProperties("Alignment").Value = Item.UserProperties("Alignment").Value
                objNote.UserProperties("Account Manager").Value = Item.UserProperties("Account Manager").Value
                objNote.UserProperties("Team").Value = Item.UserProperties("Team").Value
                objNote.UserProperties("NoteID").Value = Item.EntryID
                objNote.UserProperties("Original Sender").Value = whoami
                objNote.UserProperties("OppID").Value = Item.UserProperties("OppID").Value
                objNote.UserProperties("Opportunity Name").Value = Item.UserProperties("Opportunity Name").Value
                objNote.Subject = Item.Subject
                objNote.RTFBody = Item.RTFBody
                objNote.UserProperties("Type").Value = "Task"
                objNote.UserProperties("Activity Date").Value = Now
                objNote.Save()
                ' The task's own EntryID becomes its TaskID, which the duplicate searches below
                ' match on.
                Item.UserProperties("TaskID").value = Item.Entryid
                Item.BillingInformation = "SO Auto Filed"
                Item.Save()


                ' The global tasks folder is looked up as a sibling of the account folder, under
                ' the same parent.
                globalTasksFolder = accountFolder.Parent.Folders(settingValue)
                If TypeName(globalTasksFolder) <> "Nothing" Then
                    WaitForm = New frmWait
                    WaitForm.Show()


                    WaitForm.Label1.Text = "Updating Global Tasks "
                    WaitForm.Label1.Refresh()
                    Dim Session As RDOSession
                    Dim folderGlobalTasks As RDOFolder2
                    Dim rdoMessage As RDOTaskItem

                    ' An RDO session is created by its ProgID and logged on without arguments, and
                    ' it is logged off after the copy.
                    Session = CreateObject("SalesOutlookOMG.RDOSession")
                    Session.Logon()

                    ' Both folder and message are reopened through the RDO session by EntryID and
                    ' store ID before CopyTo runs.
                    folderGlobalTasks = Session.GetFolderFromID(globalTasksFolder.entryid, globalTasksFolder.storeid)
                    rdoMessage = Session.GetMessageFromID(Item.entryid, Item.parent.storeid)
                    rdoMessage.CopyTo(folderGlobalTasks)

                    'release memory
                    rdoMessage = Nothing
                    folderGlobalTasks = Nothing
                    Session.Logoff()
                    Session = Nothing
                    WaitForm.Close()
                    If Item.UserProperties("TaskID").Value <> "" Then
                        ' The filter is built by concatenating the TaskID into the Restrict
                        ' string, and it finds every item in the source folder that carries this
                        ' TaskID.
                        ItemToRemove = Item.Parent.Items.Restrict("[TaskID] = '" & Item.UserProperties.Find("TaskID").Value & "'")
                        If ItemToRemove.Count > 1 Then
                            ' The loop runs backwards so deletions don't shift the indexes still
                            ' to be visited. It stops at index 1, so the first match is kept.
                            ' Example: 3 matches delete items 3 and 2.
                            For X = ItemToRemove.Count To 1 Step -1
                                If X = 1 Then
                                    Exit For
                                Else
                                    ItemToRemove(X).Delete()
                                End If

                            Next
                        End If
                        ItemToRemove = Nothing
                        ' The same pruning runs in the global tasks folder. The loop's lower bound
                        ' of 2 keeps the first match there.
                        ItemToRemove = globalTasksFolder.Items.Restrict("[TaskID] = '" & Item.UserProperties.Find("TaskID").Value & "'")
                        If ItemToRemove.Count > 1 Then
                            For X = ItemToRemove.Count To 2 Step -1
                                ItemToRemove(X).Delete()
                            Next
                        End If
                    End If
                End If
            End If
        End If

        CurrentTaskID = Item.EntryID
        CurrentTaskMin = Minute(Now)

        'release memory
        accountFolder = Nothing
        globalTasksFolder = Nothing
        ItemToRemove = Nothing
        objNote = Nothing

    End Sub

End Class
