Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Releases what the argument holds.
    ''' </summary>
    Private Sub nullify(Of T)(ByRef x As T)
        x = Nothing
    End Sub

    ''' <summary>
    ''' Creates a task for the current opportunity, contact (or lead) or account, with the
    ''' selected e-mail's body, and shows it unsaved.
    ''' </summary>
    Private Sub Task_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Task.Click
        On Error Resume Next
        Dim CurrentRecordId As String = ""
        Dim oTarget As Object = Nothing
        Dim NewTask As TaskItem = Nothing
        Dim NewName As String = ""

        Dim objFolder As MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        Dim CurrentMessage = CType(Globals.ThisAddIn.Application.ActiveExplorer().Selection(1), MailItem)

        If MyCurrentOpptID <> "" Then
            CurrentRecordId = MyCurrentOpptID
            NewName = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            CurrentRecordId = MyCurrentContactID
            NewName = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            CurrentRecordId = MyCurrentAccountID
            NewName = "Account Profiles"
        End If

        If NewName = "Account Profiles" Then
            oTarget = objFolder.Items.Find("[AccountID] = '" & CurrentRecordId & "'")
        ElseIf NewName = "Account Contacts" Then
            oTarget = objFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & CurrentRecordId & "'")
            If oTarget Is Nothing Then
                oTarget = objFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & CurrentRecordId & "'")
            End If
        ElseIf NewName = "Opportunities" Then
            oTarget = objFolder.Folders("Opportunities").Items.Find("[OppID] = '" & CurrentRecordId & "'")
        End If

        If TypeName(oTarget) <> "Nothing" Then
            NewTask = CType(Globals.ThisAddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks).Items.Add("IPM.Task.SalesOutlookTask"), TaskItem)
            NewTask.UserProperties("AccountID").Value = MyCurrentAccountID
            NewTask.UserProperties("ContactID").Value = MyCurrentContactID
            NewTask.UserProperties("OppID").Value = MyCurrentOpptID
            If NewName = "Account Contacts" Then
                NewTask.UserProperties("Account Name").Value = oTarget.CompanyName
                NewTask.UserProperties("Contact Name").Value = oTarget.FullName
                NewTask.Subject = oTarget.CompanyName & " " & oTarget.FullName & " " & oTarget.BusinessTelephoneNumber & " " & oTarget.BusinessAddressCity
            End If
            If NewName = "Account Profiles" Then
                NewTask.UserProperties("Account Name").Value = oTarget.userproperties("Account Name").value
                NewTask.UserProperties("Contact Name").Value = oTarget.userproperties("Contact Name").value
                NewTask.Subject = oTarget.userproperties("Account Name").value & " - " & oTarget.userproperties("AccountPhone").value
            End If
            If NewName = "Opportunities" Then
                NewTask.UserProperties("Account Name").Value = oTarget.userproperties("Account Name").value
                NewTask.UserProperties("Contact Name").Value = oTarget.userproperties("Contact Name").value
                NewTask.Subject = oTarget.userproperties("Account Name").value & " - " & oTarget.userproperties("Opportunity Name").Value
            End If
            NewTask.UserProperties("Opportunity Name").Value = oTarget.userproperties("Opportunity Name").value
            NewTask.UserProperties("Account Manager").Value = oTarget.userproperties("Account Manager").value
            NewTask.UserProperties("Team").Value = oTarget.userproperties("Team").value
            NewTask.UserProperties("Alignment").Value = oTarget.userproperties("Alignment").value
            NewTask.UserProperties("NSAccountID").Value = oTarget.UserProperties("NSAccountID").Value
            NewTask.UserProperties("NSContactID").Value = oTarget.UserProperties("NSContactID").Value
            NewTask.UserProperties("NSOppID").Value = oTarget.UserProperties("NSOppID").Value
            NewTask.RTFBody = CurrentMessage.RTFBody
            NewTask.Display()
        End If
        oTarget = Nothing
        NewTask = Nothing
    End Sub

    ''' <summary>
    ''' Save Settings: the splitter position and the panel width, which New, ExplorerWrapper
    ''' (SOFTWARE\SalesOutlook) and ThisAddIn_Startup (SOFTWARE\JalviLin) read back.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.Click
        For Each keyName In {"SOFTWARE\\SalesOutlook", "SOFTWARE\\JalviLin"}
            Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(keyName)
            key.SetValue("SidePanelHeight", CStr(SplitContainer1.SplitterDistance))
            key.SetValue("SidePanelWidth", CStr(Me.Width))
            key.Close()
        Next
    End Sub
End Class
