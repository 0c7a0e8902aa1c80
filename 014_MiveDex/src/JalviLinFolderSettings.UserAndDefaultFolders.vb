' Stores the settings form's choices in the current user's registry as soon as a control changes,
' with no separate save step. Each handler opens its key with CreateSubKey, which creates the key
' if it is absent. Values are spread over several keys: the Office Options key, SOFTWARE\JalviLin,
' SOFTWARE\SalesOutlook and the key named by OptionsSO. Code that reads a value must use the same
' key that wrote it. The folder buttons clear TopMost while Outlook's folder picker is open, and
' the OneDrive path is also copied into the add-in's field so it applies at once.
Imports Microsoft.Win32

Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads UserName from the Office Options key. Convert.ToString turns a missing value (Nothing)
    ''' into an empty string. On Error Resume Next means any failure leaves the function returning
    ''' its default.
    ''' </summary>
    Function GetUserName() As String 'not sure where we use this.  we already set the value before
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        GetUserName = Convert.ToString(regKey.GetValue("UserName"))
    End Function


    ''' <summary>
    ''' Runs on every keystroke and writes the text to two keys, the Office Options key and the
    ''' OptionsSO key, so both hold the same name.
    ''' </summary>
    Private Sub UserName_TextChanged(sender As Object, e As EventArgs) Handles UserName.TextChanged

        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        regKey.SetValue("UserName", UserName.Text)
        Registry.CurrentUser.CreateSubKey(OptionsSO).SetValue("UserName", UserName.Text)

    End Sub

    Private Sub JalviLinFolderSettings_Activated(sender As Object, e As EventArgs)
    End Sub

    Private Sub BigButtonPanel_Paint(sender As Object, e As PaintEventArgs) Handles BigButtonPanel.Paint

    End Sub

    Private Sub UserInfoPanel_Paint(sender As Object, e As PaintEventArgs) Handles UserInfoPanel.Paint

    End Sub

    Private Sub DefaultInbox_Click(sender As Object, e As EventArgs) Handles DefaultInbox.Click
        ' With On Error Resume Next, a failing statement is skipped and execution continues, so
        ' TopMost is still restored at the end.
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey

        Dim MyFolder As Object

        ' Dropping TopMost lets Outlook's folder picker show above this form.
        Me.TopMost = False

        ' PickFolder returns Nothing when the user cancels. MyFolder is Object, so EntryID,
        ' StoreID and FullFolderPath are resolved late, at run time.
        MyFolder = Globals.JalviLin_AddIn.Application.Session.PickFolder
        ' The folder IDs go under SOFTWARE\JalviLin, not the Office Options key used for UserName
        ' and LoadCRMAtStartup. Readers must look in the matching key.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        ' TypeName gives "Nothing" for a null reference, so a cancelled pick takes the Else
        ' branch.
        If (TypeName(MyFolder) <> "Nothing") Then 'we can just default back to empty
            regKey.SetValue("DefaultInboxEntryID", MyFolder.EntryID)
            regKey.SetValue("DefaultInboxStoreID", MyFolder.Storeid)
            regKey.SetValue("DefaultInboxName", MyFolder.fullfolderpath)
            InboxName.Text = MyFolder.fullfolderpath
            InboxName.Text = MyFolder.fullfolderpath
        Else
            Dim userChoice As Integer
            userChoice = MsgBox("Would you like to remove the current folder?", vbYesNo, "JalviLin")
            If userChoice = vbYes Then
                ' Clearing writes empty strings rather than deleting the values, so readers should
                ' treat "" as no folder chosen.
                regKey.SetValue("DefaultInboxEntryID", "")
                regKey.SetValue("DefaultInboxStoreID", "")
                regKey.SetValue("DefaultInboxName", "")
                InboxName.Text = ""

            End If

        End If

        Me.TopMost = True
    End Sub

    Private Sub DefaultContacts_Click(sender As Object, e As EventArgs) Handles DefaultContacts.Click

        Me.TopMost = False

        Dim regKey As Microsoft.Win32.RegistryKey
        Dim MyFolder As Object
        MyFolder = Globals.JalviLin_AddIn.Application.Session.PickFolder
        'this Is pretty much the same as Go To, but we could use this same interface go to various folder location in the future
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        If (TypeName(MyFolder) <> "Nothing") Then 'we can just default back to empty
            regKey.SetValue("DefaultContactsEntryID", MyFolder.EntryID)
            regKey.SetValue("DefaultContactsStoreID", MyFolder.Storeid)
            regKey.SetValue("DefaultContactsName", MyFolder.fullfolderpath)
            DefaultContactsName.Text = MyFolder.fullfolderpath
        Else
            Dim userChoice As Integer
            userChoice = MsgBox("Would you like to remove the current folder?", vbYesNo, "JalviLin")
            If userChoice = vbYes Then
                regKey.SetValue("DefaultContactsEntryID", "")
                regKey.SetValue("DefaultContactsStoreID", "")
                regKey.SetValue("DefaultContactsName", "")
                DefaultContactsName.Text = ""

            End If
        End If

        Me.TopMost = True
    End Sub

    Private Sub CheckBox6_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox6.CheckedChanged
        ' Passes the checked state to SaveOption together with both the SalesOutlook and JalviLin
        ' key paths.
        SaveOption("SOFTWARE\\SalesOutlook", "SOFTWARE\\JalviLin", "CheckForUpdates", CheckBox6.Checked)
    End Sub

    Private Sub SetDates_Click(sender As Object, e As EventArgs) Handles SetDates.Click
        Me.Hide()
        Me.Close() 'close the settings first to avoid any recursion
        ' UpdateDates is opened modelessly with Show, after this form has already closed.
        Dim Update = New UpdateDates
        Update.Show()

    End Sub


    Private Sub LoadCRM_CheckedChanged(sender As Object, e As EventArgs) Handles LoadCRM.CheckedChanged
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        ' Checked.ToString gives "True" or "False". The state is stored as the string "1" or "0",
        ' not as a Boolean.
        If LoadCRM.Checked.ToString = "True" Then
            regKey.SetValue("LoadCRMAtStartup", "1")
        Else
            regKey.SetValue("LoadCRMAtStartup", "0")
        End If
    End Sub


    Private Sub Label19_ClientSizeChanged(sender As Object, e As EventArgs) Handles Label19.ClientSizeChanged

    End Sub



    Private Sub Button6_Click_3(sender As Object, e As EventArgs)


    End Sub

    Private Sub ERPUserName_TextChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub ERPCompany_TextChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub ERPPassword_TextChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub NetSuite_Click(sender As Object, e As EventArgs)
    End Sub


    Private Sub Button6_Click_4(sender As Object, e As EventArgs) Handles Button6.Click
        ' Using disposes the dialog even when the user cancels. A cancel leaves both the registry
        ' and the text box unchanged.
        Using openFolder As New FolderBrowserDialog()
            If openFolder.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Registry.CurrentUser.CreateSubKey(OptionsSO).SetValue("OneDrivePath", openFolder.SelectedPath)

                ' Setting the text fires OneDrivePath_TextChanged, which writes the same path to
                ' OptionsSO and the add-in again.
                OneDrivePath.Text = openFolder.SelectedPath
                Globals.JalviLin_AddIn.OneDrivePath = openFolder.SelectedPath

            End If
        End Using
    End Sub

    Private Sub BigButtonName6_Click(sender As Object, e As EventArgs) Handles BigButtonName6.Click

    End Sub
    ''' <summary>
    ''' Every edit, typed or set from the folder dialog, is saved to the registry and copied into
    ''' the add-in's OneDrivePath, so the add-in uses it without a restart.
    ''' </summary>
    Private Sub OneDrivePath_TextChanged(sender As Object, e As EventArgs) Handles OneDrivePath.TextChanged
        Registry.CurrentUser.CreateSubKey(OptionsSO).SetValue("OneDrivePath", OneDrivePath.Text)
        Globals.JalviLin_AddIn.OneDrivePath = OneDrivePath.Text
    End Sub
End Class
