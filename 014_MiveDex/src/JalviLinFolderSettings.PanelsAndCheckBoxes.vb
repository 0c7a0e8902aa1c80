' Part of a settings form that builds delimited Outlook folder path strings and saves checkbox and
' text settings to the current user's registry. The two shared functions each walk upward from a
' folder through its Parent chain and prepend one segment per ancestor, so the result reads from
' the top level down. The checkbox and Alignment handlers write each change straight to the
' registry, one value per control. The Settings, UserInfo, BigButton and Publish buttons switch
' which of the two panels is visible, and Publish also calls PublishSOForms.
Imports MetroFramework
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Data.OleDb
Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Returns the ancestors' names only. The starting folder's own name is never added, because
    ''' each pass appends objParent, not objFolderParent.
    ''' </summary>
    Shared Function GetFolderParent(ByVal objFolder As Object) As String
        ' Any failing late-bound call sets Err instead of throwing, and the loop condition then
        ' ends the walk at the next check.
        On Error Resume Next
        Dim objOutlook As Object
        Dim objNS As Object
        Dim objFolderParent
        Dim objParent
        Dim strTemp As String
        Dim blnSO As Boolean
        Dim blnPrivatePublic As Boolean = False
        objFolderParent = objFolder
        ' The walk ends once reading Parent fails at the top of the object chain, or once any
        ' error occurs earlier in the body.
        Do While Err.Number = 0
            objParent = objFolderParent.Parent
            If Err.Number <> 0 Then Exit Do
            ' Once a parent sitting directly under the NameSpace, Favorites or All Public Folders,
            ' or named with "JalviLin Version", is reached, blnSO stays True for every higher
            ' level.
            If Not IsNothing(objParent.parent) Then
                If TypeName(objParent.parent) = "NameSpaceClass" Or objParent.name = "Favorites" Or objParent.name = "All Public Folders" Or InStr(objParent.name, "JalviLin Version") > 0 Then
                    blnSO = True
                End If
            End If

            If blnSO Then
                If blnPrivatePublic = False Then
                    ' For a public path, only the first marked level gets a leading "|". For
                    ' example, parent "Favorites" and then "All Public Folders" give "|Favorites"
                    ' and then "\All Public Folders|Favorites".
                    If InStr(objFolder.fullfolderpath, "Public") > 0 Then
                        strTemp = "|" & objParent.Name & strTemp
                        blnPrivatePublic = True
                    Else
                        ' blnPrivatePublic stays False on this branch, so every marked level gets
                        ' a trailing "|". For example, parents "A" and then "B" give "A|" and then
                        ' "B|A|".
                        strTemp = objParent.Name & "|" & strTemp
                    End If
                Else
                    strTemp = "\" & objParent.Name & strTemp
                End If
            Else
                ' Levels below the first marked parent are prefixed with "\\". For example, with
                ' an unmarked parent "Sub", strTemp starts as "\\Sub".
                strTemp = "\\" & objParent.Name & strTemp
            End If
            ' Moving one level up each pass, with prepending, is what puts the topmost name first
            ' in the result.
            objFolderParent = objParent
        Loop
        ' Returns an empty string when the first Parent read fails.
        GetFolderParent = strTemp
    End Function
    ''' <summary>
    ''' In this variant blnSO is set only after the current name is added. The folder named
    ''' "JalviLin" therefore still gets "\\", and only its ancestors get "|" or "\".
    ''' </summary>
    Shared Function GetFolderParentold(ByVal objFolder As Object) As String
        On Error Resume Next
        Dim objOutlook As Object
        Dim objNS As Object
        Dim objFolderParent
        Dim objParent
        Dim strTemp As String
        Dim blnSO As Boolean
        Dim blnPrivatePublic As Boolean = False

        objFolderParent = objFolder
        Do While Err.Number = 0
            ' Here a failed Parent read exits before anything is added for that pass.
            objParent = objFolderParent.Parent
            If Err.Number <> 0 Then
                Exit Do
            Else
                If blnSO Then
                    If blnPrivatePublic = False Then
                        If InStr(objFolder.fullfolderpath, "Public") > 0 Then
                            strTemp = "|" & objParent.Name & strTemp
                        Else
                            strTemp = objParent.Name & "|" & strTemp
                        End If
                        ' Set on both the public and the private branch, so exactly one level gets
                        ' "|" and every level above it gets "\".
                        blnPrivatePublic = True
                    Else
                        strTemp = "\" & objParent.Name & strTemp
                    End If
                Else
                    strTemp = "\\" & objParent.Name & strTemp
                End If
            End If

            ' The exact name "JalviLin" switches the mode on for the next pass. Once blnSO is
            ' True, the Or keeps it True.
            If objParent.name = "JalviLin" Or blnSO Then
                blnSO = True
            End If
            objFolderParent = objParent
        Loop
        GetFolderParentold = strTemp
    End Function

#If False Then ' Access reports (dead: no control calls them; they need Access members real Access lacks), out of the build
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oApp As Microsoft.Office.Interop.Access.Application
        oApp = New Microsoft.Office.Interop.Access.Application
        On Error Resume Next
        oApp.OpenCurrentDatabase(gAppPath & "\JalviLinReports.mdb")
        MsgBox("test " & oApp.CurrentData.AllTables.Item(1).Name)
        Dim objTbl As Microsoft.Office.Interop.Access.AccessObject
        objTbl = oApp.CurrentData.AllTables.Item(1)
        Dim objFldInc As Microsoft.Office.Interop.Access.AccessField
        objFldInc = objTbl.Properties(10)


        Dim DAOData As Microsoft.Office.Interop.Access.AllTables
        DAOData = oApp.CurrentData.TableDefs
        MsgBox("Table nME " & DAOData.Item(1).Properties(10).Value)

        Dim fld
        For Each fld In oApp.CurrentData().TableDefs
            fld.Name()
        Next


        Dim oRpts As Microsoft.Office.Interop.Access.AllReports
        Dim Rpt As Microsoft.Office.Interop.Access.Report

        oRpts = oApp.Reports
        For Each Rpt In oRpts
        Next

        oApp.CloseCurrentDatabase()

        oApp = Nothing

    End Sub

    Private Sub Button7_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oApp As Microsoft.Office.Interop.Access.Application
        oApp = New Microsoft.Office.Interop.Access.Application
        On Error Resume Next
        oApp.OpenCurrentDatabase(gAppPath & "\jalvilinreports.mdb")

        Dim objTbl As Microsoft.Office.Interop.Access.AccessObject
        objTbl = oApp.CurrentData.AllTables.Item(1)
        Dim objFldInc As Microsoft.Office.Interop.Access.AccessField
        objFldInc = objTbl.Properties(10)


        Dim DAOData As Microsoft.Office.Interop.Access.AllTables
        DAOData = oApp.CurrentData.TableDefs
        oApp.CurrentData.Properties("AppTitle") = "JalviLin Reports"
        oApp.Application.DoCmd.Maximize()
        oApp.Application.DoCmd.GoToPage("Reports")

        Dim oRpts As Microsoft.Office.Interop.Access.AllReports
        Dim sobjCP As Microsoft.Office.Interop.Access.CurrentProject
        Dim ocurProj
        Dim Rpt As Microsoft.Office.Interop.Access.Report

        sobjCP = oApp.CurrentProject
        oRpts = sobjCP.AllReports
        Rpt = sobjCP.Item(0)
        Dim intY As Integer = 0
        For intY = 0 To oApp.CurrentProject.AllReports.Count - 1
            MsgBox(oApp.CurrentProject.AllReports.Item(intY).Name)
            oApp.DoCmd.OpenReport(oRpts.Item(intY).Name, Microsoft.Office.Interop.Access.AcView.acViewPreview)
            oApp.Application.Visible = True
        Next

        oApp = Nothing
    End Sub
#End If

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        Dim oreg As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key writable, creating it first if it is missing, so the first
        ' toggle works on a fresh profile.
        oreg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        If CheckBox2.Checked = True Then
            ' The flag is stored as the string "1" or "0", not as a number. Whatever reads it must
            ' compare strings.
            oreg.SetValue("SyncAllContacts", "1")
        Else
            oreg.SetValue("SyncAllContacts", "0")
        End If
        ' Closed on every call, so each toggle opens and releases its own handle.
        oreg.Close()
    End Sub

    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        Dim oreg As Microsoft.Win32.RegistryKey
        oreg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        If CheckBox3.Checked = True Then
            oreg.SetValue("PDAContactSync", "1")
        Else
            oreg.SetValue("PDAContactSync", "0")
        End If
        oreg.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim oreg As Microsoft.Win32.RegistryKey
        ' Unlike the other two checkboxes, this setting goes under a key directly beneath
        ' SOFTWARE, not under the Outlook Options key.
        oreg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        If CheckBox1.Checked = True Then
            oreg.SetValue("SaveEmailOpportunity", "1")
        Else
            oreg.SetValue("SaveEmailOpportunity", "0")
        End If
        oreg.Close()
    End Sub

    Private Sub Button6_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Settings.Click

        ' Hides both panels, leaving neither panel shown.
        UserInfoPanel.Hide()
        BigButtonPanel.Hide()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserInfo.Click
        ' The UserInfo and BigButton handlers each hide the other panel first, so at most one of
        ' the two panels is visible.
        BigButtonPanel.Hide()
        UserInfoPanel.Show()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BigButton.Click
        UserInfoPanel.Hide()
        BigButtonPanel.Show()
    End Sub

    Private Sub Label10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Fires on every text change, so each keystroke rewrites the value with the whole current
    ''' text. An empty box stores an empty string.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Alignment.TextChanged
        Dim oreg As Microsoft.Win32.RegistryKey
        oreg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        oreg.SetValue("Alignment", Alignment.Text)
        oreg.Close()
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Publish.Click
        UserInfoPanel.Hide()
        BigButtonPanel.Hide()
        ' The message box appears only after PublishSOForms returns. If PublishSOForms throws, the
        ' message is not shown.
        PublishSOForms()
        MsgBox("Forms Published")
    End Sub

    Public Function GetDLLPath() As String
        Dim strDLLPath As String
        ' Location is the full file path of the assembly that contains this code, including its
        ' file name.
        strDLLPath = System.Reflection.Assembly.GetExecutingAssembly().Location
        ' Replace is case-sensitive and removes every match. For example, "C:\Addin\JalviLin.dll"
        ' becomes "C:\Addin\", with a trailing separator. A differently named file returns its
        ' full path unchanged.
        strDLLPath = Replace(strDLLPath, "JalviLin.dll", "")
        Return strDLLPath
    End Function


End Class
