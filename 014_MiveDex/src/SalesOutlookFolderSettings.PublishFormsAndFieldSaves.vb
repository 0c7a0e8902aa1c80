Imports Microsoft.Win32
Imports System.Security.Cryptography

Imports Microsoft.Office.Interop

Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    Public Shared Sub PublishSOForms()

        Dim calFolder As Outlook.MAPIFolder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)
        Dim taskfolder As Outlook.MAPIFolder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks)

        Dim strPSTFilePathTemp As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
        Dim strPSTFilePathInstall As String = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "\SalesOutlook\"

        On Error Resume Next
        FileCopy(strPSTFilePathInstall + "Forms.pst", strPSTFilePathTemp + "Forms.pst")
        Globals.SalesOutlook_AddIn.Application.Session.AddStore(strPSTFilePathTemp + "Forms.pst")

        Dim formsFolder As Outlook.MAPIFolder = Globals.SalesOutlook_AddIn.Application.Session.Folders("Personal Forms").Folders("Task Folder") 'folder for which form is to be associated

        Dim publishParentFolder As Outlook.MAPIFolder = formsFolder.Parent
        Dim formTask As Outlook.TaskItem = formsFolder.Items.Add("IPM.Task.SalesOutlookTask")
        Dim formDescriptionTask As Outlook.FormDescription = formTask.FormDescription
        formDescriptionTask.PublishForm(Outlook.OlFormRegistry.olFolderRegistry, taskfolder)
        formsFolder = Nothing

        formsFolder = Globals.SalesOutlook_AddIn.Application.Session.Folders("Personal Forms").Folders("Calendar Folder") 'folder for which form is to be associated
        Dim formApptItem As Outlook.AppointmentItem = formsFolder.Items.Add("IPM.Appointment.SalesOutlookAppt")
        Dim formDescriptionAppt As Outlook.FormDescription = formApptItem.FormDescription
        formDescriptionAppt.PublishForm(Outlook.OlFormRegistry.olFolderRegistry, calFolder)

        formApptItem = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olAppointmentItem)

        formApptItem.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("NSApptID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("Inquiry Type", Outlook.OlUserPropertyType.olText, True)
        formApptItem.UserProperties.Add("NoteID", Outlook.OlUserPropertyType.olText, True)
        formApptItem.Close(Outlook.OlInspectorClose.olDiscard)

        formTask = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olTaskItem)
        formTask.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("TaskID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("Inquiry Type", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("NoteID", Outlook.OlUserPropertyType.olText, True)

        formTask.UserProperties.Add("NSTaskID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
        formTask.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)

        formTask.Close(Outlook.OlInspectorClose.olDiscard)

        Dim formEmail As Outlook.MailItem = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olMailItem)
        formEmail.UserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("ApptID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("Inquiry Type", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("NoteID", Outlook.OlUserPropertyType.olText, True)

        formEmail.UserProperties.Add("NSNoteID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
        formEmail.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)

        formEmail.Close(Outlook.OlInspectorClose.olDiscard)

        Globals.SalesOutlook_AddIn.Application.Session.RemoveStore(publishParentFolder)

        formApptItem = Nothing
        formTask = Nothing
        formEmail = Nothing
        formsFolder = Nothing

    End Sub

    Private Sub Label11_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub AccountProfiles_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccountProfiles.TextChanged

    End Sub


    Private Sub TextBox20_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonName1.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonName1", BigButtonName1.Text)

        SOKey.Close()
    End Sub

    Private Sub BigButtonName2_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonName2.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonName2", BigButtonName2.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonName3_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonName3.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonName3", BigButtonName3.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonName4_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonName4.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonName4", BigButtonName4.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonName5_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonName5.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonName5", BigButtonName5.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonName6_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonName6.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonName6", BigButtonName6.Text)
        SOKey.Close()
    End Sub
    Private Sub BigButtonFolder1_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonFolder1.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonFolder1", BigButtonFolder1.Text)
        SOKey.Close()
    End Sub
    Private Sub BigButtonFolder2_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonFolder2.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonFolder2", BigButtonFolder2.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonFolder3_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonFolder3.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonFolder3", BigButtonFolder3.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonFolder4_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonFolder4.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonFolder4", BigButtonFolder4.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonFolder5_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonFolder5.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonFolder5", BigButtonFolder5.Text)
        SOKey.Close()
    End Sub

    Private Sub BigButtonFolder6_TextChanged(sender As System.Object, e As System.EventArgs) Handles BigButtonFolder6.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("BigButtonFolder6", BigButtonFolder6.Text)
        SOKey.Close()
    End Sub


    Private Sub CheckBox4_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox4.CheckedChanged
        SaveOption(OptionsSO, OptionsJL, "AutoFileAtStartup", CheckBox4.Checked)
    End Sub
    Private Sub TextBox1_TextChanged_1(sender As System.Object, e As System.EventArgs) Handles TextBox1.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserFirstName", TextBox1.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox2_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox2.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserLastName", TextBox2.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox3_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox3.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserJobTitle", TextBox3.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox4_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox4.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserDepartment", TextBox4.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox8_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox8.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserCompanyName", TextBox8.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox7_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox7.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserCompanyAddress", TextBox7.Text)

        SOKey.Close()
    End Sub


    Private Sub TextBox6_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox6.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserCompanyAddress2", TextBox6.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox5_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox5.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserCompanyAddress3", TextBox5.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox10_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox10.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserPhoneOffice", TextBox10.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox9_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox9.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserPhoneCell", TextBox9.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox30_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox30.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserFax", TextBox30.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox29_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox29.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserEmail1", TextBox29.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox24_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox24.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserEmail2", TextBox24.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox20_TextChanged_1(sender As System.Object, e As System.EventArgs) Handles TextBox20.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserSalutation", TextBox20.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox11_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox11.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        SOKey.SetValue("UserClosing", TextBox11.Text)

        SOKey.Close()
    End Sub

    Private Sub TextBox32_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox32.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SOKey.SetValue("SiteID", TextBox32.Text)
        SOKey.Close()
    End Sub

    Private Sub CheckBox5_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox5.CheckedChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        If CheckBox5.Checked Then
            SOKey.SetValue("AutoNotesArchive", "1")
        Else
            SOKey.SetValue("AutoNotesArchive", "0")
        End If
        SOKey.Close()
    End Sub

    Private Sub DateTimePicker1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles DateTimePicker1.ValueChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        If DateTimePicker1.Text <> "" Then
            SOKey.SetValue("FileInboxRunDate", DateTimePicker1.Text)
        End If


        SOKey.Close()
    End Sub
    Private Sub DateTimePicker2_ValueChanged(sender As System.Object, e As System.EventArgs) Handles DateTimePicker2.ValueChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        If DateTimePicker2.Text <> "" Then
            SOKey.SetValue("FileSentRunDate", DateTimePicker2.Text)
        End If
        SOKey.Close()
    End Sub


    Private Sub CCPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles CCPassword.TextChanged
        Dim SOKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        ' kept encrypted for the current Windows user (Base64 of the protected bytes); Load reads it back
        SOKey.SetValue("PWD", Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(CCPassword.Text), Nothing, DataProtectionScope.CurrentUser)))

        SOKey.Close()
    End Sub
End Class
