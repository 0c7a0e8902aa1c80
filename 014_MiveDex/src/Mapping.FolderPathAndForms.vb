' Builds a display path for an Outlook folder from its ancestors, attaches SalesOutlook data files
' to the current Outlook session, and publishes the custom task and appointment forms.
' GetFolderParent stands alone and only reads the folder tree. addPST and PublishSOForms both
' locate their files under the APPDATA SalesOutlook folder and attach them with AddStore.
' PublishSOForms attaches its forms store only long enough to publish from it and then removes it
' again.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.Mail
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Outlook
Imports MiveDex.SalesOutlook_NE
Imports System.Speech

Partial Module Mapping

#Region "MailClassification"


    ''' <summary>
    ''' Only ancestors are written into the result, never the folder's own name. Separators change
    ''' once a folder named "SalesOutlook" has been passed. Any error ends the walk and returns
    ''' whatever has been built so far.
    ''' </summary>
    Function GetFolderParent(objFolder) As String
        On Error Resume Next
        Dim strFolderPath As String
        Dim objParent
        Dim objCurrentFolder
        Dim bolSO As Boolean = False
        Dim bolPublic As Boolean = False

        objCurrentFolder = objFolder
        ' Err is never cleared inside the loop, so the first error from any step ends the walk.
        ' That includes a failing Parent call or a failing Name call at the top of the tree.
        Do While Err.Number = 0
            objParent = objCurrentFolder.Parent
            If Err.Number <> 0 Then Exit Do

            ' Trace for the chain X → A → SalesOutlook → R, with the folder not under "Public": A
            ' gives "\\A", SalesOutlook gives "\\SalesOutlook\\A", and R gives
            ' "R|\\SalesOutlook\\A". Any later ancestor would be added as "\" plus its name.
            If bolSO = True Then
                If bolPublic = False Then
                    ' This tests the starting folder's full path, not the parent's. The result
                    ' therefore decides which side of the first name after "SalesOutlook" the "|"
                    ' lands on.
                    If InStr(objFolder.fullfolderpath, "Public") > 0 Then
                        strFolderPath = "|" & objParent.Name & strFolderPath
                    Else
                        strFolderPath = objParent.Name & "|" & strFolderPath
                    End If
                    bolPublic = True
                Else
                    strFolderPath = "\" & objParent.Name & strFolderPath
                End If
            Else
                strFolderPath = "\\" & objParent.Name & strFolderPath
            End If

            ' The flag is set only after this parent has already been added with "\\". The switch
            ' to "|" and "\" therefore begins with the next ancestor, and once set the flag stays
            ' set.
            If objParent.name = "SalesOutlook" Or bolSO = True Then bolSO = True

            objCurrentFolder = objParent
        Loop

        ' strFolderPath starts as Nothing, which concatenates as empty, so a folder with no
        ' reachable parent yields Nothing.
        GetFolderParent = strFolderPath
    End Function


    ''' <summary>
    ''' Attaches the existing SalesOutlook.pst only when the file is present. With On Error Resume
    ''' Next, a failed AddStore is silently ignored.
    ''' </summary>
    Public Sub addPST()
        On Error Resume Next
        Dim appDataFolder As String
        Dim sFilename As String

        appDataFolder = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
        sFilename = Path.Combine(appDataFolder, "SalesOutlook.pst")
        If File.Exists(sFilename) Then
            Globals.SalesOutlook_AddIn.Application.Session.AddStore(sFilename)
        End If

    End Sub

    ''' <summary>
    ''' Errors up to the calendar publish go to PublishFailed and are rethrown to the caller. After
    ''' that point, failures are skipped silently.
    ''' </summary>
    Public Sub PublishSOForms()
        On Error GoTo PublishFailed
        Dim calendarFolder As Outlook.MAPIFolder
        Dim AppLocalData As String
        Dim tasksFolder As Outlook.MAPIFolder
        Dim oStore As Outlook.MAPIFolder
        Dim oParent As Outlook.MAPIFolder

        calendarFolder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
        tasksFolder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)

        AppLocalData = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
        Dim appDir As String = Environment.GetEnvironmentVariable("ProgramFiles(x86)")

        ' On systems without the "ProgramFiles(x86)" variable the lookup returns Nothing, which
        ' equals "" in Visual Basic, so the plain Program Files folder is used instead.
        If appDir = "" Then appDir = Environment.GetEnvironmentVariable("ProgramFiles")
        appDir = appDir & "\SalesOutlook\"

        ' If the APPDATA SalesOutlook folder or the source file is missing, this fails while
        ' oParent is still Nothing. The handler then only rethrows.
        FileCopy(appDir & "Forms.pst", AppLocalData & "Forms.pst")
        Globals.SalesOutlook_AddIn.Application.Session.AddStore(AppLocalData & "Forms.pst")
        ' The copied file is expected to hold "Personal Forms" with "Task Folder" and "Calendar
        ' Folder" beneath it. If attaching failed, these lookups fail and the error is passed on
        ' to the caller.
        oStore = Globals.SalesOutlook_AddIn.Application.Session.Folders("Personal Forms").Folders("Task Folder")
        ' oParent is the root folder of the attached forms store. RemoveStore needs it both at the
        ' end of this method and in the handler.
        oParent = oStore.Parent
        Dim objItem As Outlook.TaskItem = oStore.Items.Add("IPM.Task.SalesOutlookTask")
        Dim objForm As Outlook.FormDescription = objItem.FormDescription

        ' The form definition comes from a new item in the forms store. It is published into the
        ' default Tasks folder's registry, so that folder's items can use the message class.
        objForm.PublishForm(Outlook.OlFormRegistry.olFolderRegistry, tasksFolder)
        oStore = Nothing

        oStore = Globals.SalesOutlook_AddIn.Application.Session.Folders("Personal Forms").Folders("Calendar Folder")
        Dim objItem2 As Outlook.AppointmentItem = oStore.Items.Add("IPM.Appointment.SalesOutlookAppt")
        Dim objForm2 As Outlook.FormDescription = objItem2.FormDescription

        objForm2.PublishForm(Outlook.OlFormRegistry.olFolderRegistry, calendarFolder)
        ' From here on, errors no longer reach PublishFailed. If a step fails, including the final
        ' RemoveStore, the method still returns normally.
        On Error Resume Next

        ' Each user property is added with the third argument True, which also adds it to folder
        ' fields. The item only serves to carry these calls and is discarded unsaved.
        objItem2 = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olAppointmentItem)
        objItem2.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Inquiry Type", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True)
        objItem2.UserProperties.Add("NoteID", Outlook.OlUserPropertyType.olText, True)
        objItem2.Close(Outlook.OlInspectorClose.olDiscard)

        objItem = Globals.SalesOutlook_AddIn.Application.CreateItem(OlItemType.olTaskItem)
        objItem.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
        ' Task items receive "TaskID" where appointments and mail receive "ApptID". Task items
        ' also have no "Inquiry Type".
        objItem.UserProperties.Add("TaskID", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True)
        objItem.UserProperties.Add("NoteID", Outlook.OlUserPropertyType.olText, True)
        objItem.Close(Outlook.OlInspectorClose.olDiscard)

        Dim objItem3 As Outlook.MailItem = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olMailItem)
        objItem3.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True)
        objItem3.UserProperties.Add("NoteID", Outlook.OlUserPropertyType.olText, True)
        objItem3.Close(Outlook.OlInspectorClose.olDiscard)

        ' Detaches the forms store once publishing is done, so it only stays attached for the
        ' length of this method.
        Globals.SalesOutlook_AddIn.Application.Session.RemoveStore(oParent)
        objItem2 = Nothing
        objItem = Nothing
        objItem3 = Nothing
        oStore = Nothing
        Exit Sub

PublishFailed:
        ' Detach the forms store when it was found before the failure, then pass the error on.
        Dim publishErr As System.Exception = Err.GetException()
        If oParent IsNot Nothing Then Globals.SalesOutlook_AddIn.Application.Session.RemoveStore(oParent)
        Throw publishErr
    End Sub

  

#End Region




End Module
