' Adds a fixed set of text user properties to Outlook items as they open in an inspector, linking
' them to contacts, accounts, opportunities and inquiries. The NewInspector handler checks the
' opened item's message class. A custom setup post sets the shared formopen flag, and tasks and
' appointments get their link fields. Unsaved tasks and appointments receive empty fields. A saved
' task with almost no user properties instead gets its fields copied from a matching record in a
' Global Tasks folder found next to Hostfolder.
Imports System.Threading
Imports Microsoft.Office.Interop
Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' Runs for every inspector Outlook opens. The three message-class tests are separate Ifs, and
    ''' a given class matches at most one of them. The item is reached late-bound through
    ''' CurrentItem, so members such as messageclass and Saved are resolved at run time.
    ''' </summary>
    Private Sub inspectors_NewInspector(ByVal Inspector As Outlook.Inspector) Handles inspectors.NewInspector

        ' Any failing call, such as a read or an Add that raises an error, is skipped and
        ' execution continues with the next line, so one failure does not stop the remaining
        ' steps.
        On Error Resume Next

        ' Only an item whose message class equals this custom post class changes the shared flag.
        If Inspector.CurrentItem.messageclass = "IPM.Post.SalesOutlookSetup" Then

            ' This handler only ever sets the shared flag to True; it never sets it back to False.
            formopen = True

        End If

        'if task is linked to opportunity, add the OppID as a userproperty from the task folder so it stays with the task even if the user changes the sub

        If Inspector.CurrentItem.messageclass = "IPM.Task" Then
            ' An unsaved task, such as one just created, gets every link field added empty. The
            ' True argument also defines each field in the folder. This list has no Team field,
            ' unlike the copy branch below.
            If Inspector.CurrentItem.Saved = False Then
                Inspector.CurrentItem.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("TaskID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("NSTaskID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
            ElseIf Inspector.CurrentItem.UserProperties.count < 2 Then
                ' Searches the Global Tasks folder under Hostfolder's parent for the record whose
                ' TaskID property equals this task's EntryID. The quotes make it a string
                ' comparison, and Find returns Nothing when no item matches.
                Dim taskitem As Object = Hostfolder.Parent.Folders("Global Tasks").Items.Find("[TaskID] = '" & Inspector.CurrentItem.entryid & "'")
                ' TypeName of a Nothing reference is the string "Nothing", so this test skips all
                ' stamping when the lookup found no record.
                If TypeName(taskitem) <> "Nothing" Then
                    ' Fields must exist before values can be assigned to them, so all fifteen are
                    ' added first, Team included.
                    Inspector.CurrentItem.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("TaskID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("NSTaskID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True)
                    Inspector.CurrentItem.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)

                    ' Each value is copied by name from the found record. If the record lacks one
                    ' of these properties, only that assignment fails and is skipped, and the
                    ' field keeps whatever Add gave it.
                    Inspector.CurrentItem.UserProperties("ContactID").value = taskitem.UserProperties("ContactID").value
                    Inspector.CurrentItem.UserProperties("AccountID").value = taskitem.UserProperties("AccountID").value
                    Inspector.CurrentItem.UserProperties("Contact Name").value = taskitem.UserProperties("Contact Name").value
                    Inspector.CurrentItem.UserProperties("Account Name").value = taskitem.UserProperties("Account Name").value
                    Inspector.CurrentItem.UserProperties("Alignment").value = taskitem.UserProperties("Alignment").value
                    Inspector.CurrentItem.UserProperties("Account Manager").value = taskitem.UserProperties("Account Manager").value
                    Inspector.CurrentItem.UserProperties("Team").value = taskitem.UserProperties("Team").value
                    Inspector.CurrentItem.UserProperties("OppID").value = taskitem.UserProperties("OppID").value
                    Inspector.CurrentItem.UserProperties("Opportunity Name").value = taskitem.UserProperties("Opportunity Name").value
                    Inspector.CurrentItem.UserProperties("TaskID").value = taskitem.UserProperties("TaskID").value
                    Inspector.CurrentItem.UserProperties("NSTaskID").value = taskitem.UserProperties("NSTaskID").value
                    Inspector.CurrentItem.UserProperties("NSAccountID").value = taskitem.UserProperties("NSAccountID").value
                    Inspector.CurrentItem.UserProperties("NSContactID").value = taskitem.UserProperties("NSContactID").value
                    Inspector.CurrentItem.UserProperties("Inquiry Name").value = taskitem.UserProperties("Inquiry Name").value
                    Inspector.CurrentItem.UserProperties("Inquiry ID").value = taskitem.UserProperties("Inquiry ID").value

                End If

            End If

        End If

        ' Appointments are stamped only while unsaved. Unlike tasks, there is no lookup branch for
        ' saved appointments.
        If Inspector.CurrentItem.messageclass = "IPM.Appointment" Then
            If Inspector.CurrentItem.Saved = False Then
                Inspector.CurrentItem.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
                ' Appointments carry ApptID and NSApptID where tasks carry TaskID and NSTaskID.
                ' The other twelve names match the new-task list.
                Inspector.CurrentItem.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("NSApptID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True)
                Inspector.CurrentItem.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
            End If
        End If

    End Sub

End Class
