Imports Microsoft.Win32
Imports System.Security.Cryptography

' The settings window's Load and the handlers of its designer's controls: each option under the
' key, or both product keys, it is read from.
Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    Private Const OptionsSO As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook"
    Private Const OptionsJL As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin"

    Private Shared Function Value(key As String, name As String) As String
        Return Convert.ToString(Registry.CurrentUser.CreateSubKey(key).GetValue(name, ""))
    End Function

    ' an option read under both product names
    Private Shared Sub SaveOption(key1 As String, key2 As String, name As String, isOn As Boolean)
        Registry.CurrentUser.CreateSubKey(key1).SetValue(name, If(isOn, "1", "0"))
        Registry.CurrentUser.CreateSubKey(key2).SetValue(name, If(isOn, "1", "0"))
    End Sub

    Private Sub SalesOutlookFolderSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
        AccountProfiles.Text = Value(OptionsJL, "AccountProfileFolderName")
        SystemFolder.Text = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(Value(OptionsSO, "SystemFolderID"), Value(OptionsSO, "SalesOutlookStoreID")).FolderPath
        UserName.Text = Value(OptionsJL, "UserName")
        Alignment.Text = Value(OptionsJL, "Alignment")
        DesktopSearch.Checked = Value(OptionsJL, "EnableDesktopSearch") = "1"
        SaveIncomingEmail.Checked = Value(OptionsJL, "AutoFileEmails") = "1"
        SentEmails.Checked = Value(OptionsJL, "AutoFileSentEmails") = "1"
        InternalEmail.Checked = Value(OptionsJL, "SaveExchangeEmail") = "1"
        CheckBox2.Checked = Value(OptionsJL, "SyncAllContacts") = "1"
        CheckBox3.Checked = Value(OptionsJL, "PDAContactSync") = "1"
        LoadCRM.Checked = Value(OptionsJL, "LoadCRMAtStartup") = "1"
        PlannerTask.Checked = Value(OptionsJL, "PlannerTask") = "1"
        CheckBox1.Checked = Value("SOFTWARE\\JalviLin", "SaveEmailOpportunity") = "1"
        CheckBox6.Checked = Value("SOFTWARE\\JalviLin", "CheckForUpdates") = "1"
        InboxName.Text = Value("SOFTWARE\\JalviLin", "DefaultInboxName")
        DefaultContactsName.Text = Value("SOFTWARE\\SalesOutlook", "DefaultContactsName")
        DisableWorkFlow.Checked = Value("SOFTWARE\\SalesOutlook", "DisableWorkFlow") = "1"
        PopOut.Checked = Value("SOFTWARE\\SalesOutlook", "BigButtonPopOut") = "1"
        TextBox32.Text = Value("SOFTWARE\\SalesOutlook", "SiteID")
        CCPassword.Text = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(Value("SOFTWARE\\SalesOutlook", "PWD")), Nothing, DataProtectionScope.CurrentUser))
        OneDrivePath.Text = Value(OptionsSO, "OneDrivePath")
        CheckBox4.Checked = Value(OptionsSO, "AutoFileAtStartup") = "1"
        CheckBox5.Checked = Value(OptionsSO, "AutoNotesArchive") = "1"
        If IsDate(Value(OptionsSO, "FileInboxRunDate")) Then DateTimePicker1.Value = CDate(Value(OptionsSO, "FileInboxRunDate"))
        If IsDate(Value(OptionsSO, "FileSentRunDate")) Then DateTimePicker2.Value = CDate(Value(OptionsSO, "FileSentRunDate"))
        For i = 1 To 6
            Controls.Find("BigButtonName" & i, True)(0).Text = Value("SOFTWARE\\SalesOutlook", "BigButtonName" & i)
            Controls.Find("BigButtonFolder" & i, True)(0).Text = Value("SOFTWARE\\SalesOutlook", "BigButtonFolder" & i)
        Next
        Dim userBoxes = {"UserFirstName", "TextBox1", "UserLastName", "TextBox2", "UserJobTitle", "TextBox3", "UserDepartment", "TextBox4",
            "UserCompanyName", "TextBox8", "UserCompanyAddress", "TextBox7", "UserCompanyAddress2", "TextBox6", "UserCompanyAddress3", "TextBox5",
            "UserPhoneOffice", "TextBox10", "UserPhoneCell", "TextBox9", "UserFax", "TextBox30", "UserEmail1", "TextBox29", "UserEmail2", "TextBox24",
            "UserSalutation", "TextBox20", "UserClosing", "TextBox11"}
        For i = 0 To userBoxes.Length - 1 Step 2
            Controls.Find(userBoxes(i + 1), True)(0).Text = Value(OptionsSO, userBoxes(i))
        Next
    End Sub

    ' System Folder "Select": the folder the System Folder cache reads
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim folder = Globals.SalesOutlook_AddIn.Application.Session.PickFolder
        If folder Is Nothing Then Exit Sub
        Registry.CurrentUser.CreateSubKey(OptionsSO).SetValue("SystemFolderID", folder.EntryID)
        SystemFolder.Text = folder.FolderPath
    End Sub

    ' User Name "Select": the mailbox's user (UserName_TextChanged stores it)
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        UserName.Text = Globals.SalesOutlook_AddIn.Application.Session.CurrentUser.Name
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Me.Close()
    End Sub

    ' the CRM database folder: FindFolder searches every store, stores it and maps
    Private Sub SelectFolder_Click(sender As Object, e As EventArgs) Handles SelectFolder.Click
        SetDatabase = True
        FindFolder()
        AccountProfiles.Text = Value(OptionsJL, "AccountProfileFolderName")
    End Sub

    Private Sub MapButton_Click(sender As Object, e As EventArgs) Handles MapButton.Click
        Mapping.map(True)
    End Sub

    Private Sub DesktopSearch_CheckedChanged(sender As Object, e As EventArgs) Handles DesktopSearch.CheckedChanged
        SaveOption(OptionsSO, OptionsJL, "EnableDesktopSearch", DesktopSearch.Checked)
    End Sub

    Private Sub SaveIncomingEmail_CheckedChanged(sender As Object, e As EventArgs) Handles SaveIncomingEmail.CheckedChanged
        SaveOption(OptionsSO, OptionsJL, "AutoFileEmails", SaveIncomingEmail.Checked)
    End Sub

    Private Sub SentEmails_CheckedChanged(sender As Object, e As EventArgs) Handles SentEmails.CheckedChanged
        SaveOption(OptionsSO, OptionsJL, "AutoFileSentEmails", SentEmails.Checked)
    End Sub

    Private Sub InternalEmail_CheckedChanged(sender As Object, e As EventArgs) Handles InternalEmail.CheckedChanged
        SaveOption(OptionsSO, OptionsJL, "SaveExchangeEmail", InternalEmail.Checked)
    End Sub

    Private Sub PlannerTask_CheckedChanged(sender As Object, e As EventArgs) Handles PlannerTask.CheckedChanged
        SaveOption(OptionsSO, OptionsJL, "PlannerTask", PlannerTask.Checked)
    End Sub

    Private Sub DisableWorkFlow_CheckedChanged(sender As Object, e As EventArgs) Handles DisableWorkFlow.CheckedChanged
        SaveOption("SOFTWARE\\SalesOutlook", "SOFTWARE\\JalviLin", "DisableWorkFlow", DisableWorkFlow.Checked)
    End Sub

    Private Sub PopOut_CheckedChanged(sender As Object, e As EventArgs) Handles PopOut.CheckedChanged
        Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook").SetValue("BigButtonPopOut", If(PopOut.Checked, "1", "0"))
    End Sub

    ' "Reset Categories"
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        CreateCategories()
    End Sub

    Private Sub ProcessNotes_Click(sender As Object, e As EventArgs) Handles ProcessNotes.Click
        ConvertNotes()
    End Sub
End Class
