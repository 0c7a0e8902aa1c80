' Files the first selected mail as a note post linked to the current opportunity, contact or
' account record, picking the one whose ID is set in that order of preference. It finds that
' record in the folder tree located by FolderID and StoreID, then creates a post in its Notes
' subfolder and copies IDs, names and team fields into it. If the registry gives a base path, it
' saves the mail as an .eml file under a per-account subfolder through the session object and
' records the relative path on the note. Otherwise it attaches the mail by value. The session is
' logged on before any lookup and logged off at the end, and the note is only displayed, never
' saved here.
Imports Microsoft.Office.Interop
Imports system.Xml
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO.MemoryStream
Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Net.Mail

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    Private Sub Note_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Every failing statement is skipped and execution continues. For example, if the first
        ' selected item is not a mail item, the cast fails, MySelectedItem stays Nothing and the
        ' handler exits at the next check.
        On Error Resume Next
        Dim VarID As String = ""
        Dim MyRecord3 As Object = Nothing
        Dim MyNote As Outlook.PostItem = Nothing
        Dim MyFolderTarget As String = ""

        Dim MyAccountFolder As Outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        ' Only the first item of the explorer selection is filed, however many are selected.
        Dim MySelectedItem As Outlook.MailItem = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)
        If MySelectedItem Is Nothing Then Exit Sub
        Dim rdoSession As Object
        rdoSession = CreateObject("JalviLinOMG.RDOSession")
        rdoSession.Logon()

        ' The most specific ID wins: an opportunity ID beats a contact ID, which beats an account
        ' ID. If all three are empty, no target is chosen, MyRecord3 stays Nothing and no note is
        ' created.
        If MyCurrentOpptID <> "" Then
            VarID = MyCurrentOpptID
            MyFolderTarget = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            VarID = MyCurrentContactID
            MyFolderTarget = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            VarID = MyCurrentAccountID
            MyFolderTarget = "Account Profiles"
        End If

        If MyFolderTarget = "Account Profiles" Then
            MyRecord3 = MyAccountFolder.Items.Find("[AccountID] = '" & VarID & "'")
        ElseIf MyFolderTarget = "Account Contacts" Then
            MyRecord3 = MyAccountFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & VarID & "'")
            ' In Visual Basic, TypeName returns "Nothing" when Find matched no item. In that case
            ' the lookup retries in the Leads folder, a sibling of the account folder.
            If TypeName(MyRecord3) = "Nothing" Then
                MyRecord3 = MyAccountFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & VarID & "'")
            End If
        ElseIf MyFolderTarget = "Opportunities" Then
            MyRecord3 = MyAccountFolder.Folders("Opportunities").Items.Find("[OppID] = '" & VarID & "'")
        End If

        ' The note is built only when a record was found. The later copies read user properties
        ' from that record through late binding.
        If TypeName(MyRecord3) <> "Nothing" Then
            MyNote = MyAccountFolder.Folders("Notes").Items.Add("IPM.Post.Note")
            ' The three current IDs are copied as they stand, so fields for levels that were not
            ' selected stay empty strings.
            MyNote.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            MyNote.UserProperties.Item("ContactID").Value = MyCurrentContactID
            MyNote.UserProperties.Item("OppID").Value = MyCurrentOpptID
            MyNote.UserProperties.Item("NSAccountID").Value = MyRecord3.UserProperties.Item("NSAccountID").Value
            MyNote.UserProperties.Item("NSContactID").Value = MyRecord3.UserProperties.Item("NSContactID").Value
            MyNote.UserProperties.Item("NSOppID").Value = MyRecord3.UserProperties.Item("NSOppID").Value

            If MyFolderTarget = "Account Contacts" Then
                Dim newadditem As Outlook.ContactItem = Nothing
                ' TryCast is used because a record from the contact branch may come from Leads, so
                ' company and full name are read from the contact fields rather than from user
                ' properties.
                newadditem = TryCast(MyRecord3, Outlook.ContactItem)
                MyNote.UserProperties.Item("Account Name").Value = newadditem.CompanyName
                MyNote.UserProperties.Item("Contact Name").Value = newadditem.FullName
                newadditem = Nothing
            Else
                MyNote.UserProperties.Item("Account Name").Value = MyRecord3.userproperties.Item("Account Name").value
                MyNote.UserProperties.Item("Contact Name").Value = MyRecord3.userproperties.Item("Contact Name").value
            End If

            MyNote.UserProperties.Item("Opportunity Name").Value = MyRecord3.userproperties.Item("Opportunity Name").value
            MyNote.UserProperties.Item("Account Manager").Value = MyRecord3.userproperties.Item("Account Manager").value
            MyNote.UserProperties.Item("Team").Value = MyRecord3.userproperties.Item("Team").value
            MyNote.UserProperties.Item("Alignment").Value = MyRecord3.userproperties.Item("Alignment").value
            MyNote.UserProperties.Item("Activity Date").Value = Now()

            MyNote.UserProperties.Item("Type").Value = "Email (Received)"

            MyNote.Subject = MySelectedItem.Subject

            MyNote.HTMLBody = MySelectedItem.HTMLBody

            Dim MyOutlookRegistryKey As Microsoft.Win32.RegistryKey
            ' CreateSubKey opens the key under the current user, or creates it if it is absent.
            ' Missing values therefore come back as empty strings instead of raising an error.
            MyOutlookRegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
            Dim MyUserName As String
            MyUserName = CStr(MyOutlookRegistryKey.GetValue("UserName", ""))

            Dim fnamePath As String = ""
            Dim KeyPath As String = ""
            Dim FolderName As String = ""
            fnamePath = CStr(MyOutlookRegistryKey.GetValue("OneDrivePath", ""))
            MyOutlookRegistryKey.Close()

            ' An empty base path skips the file export, and the mail is attached to the note
            ' instead.
            If fnamePath <> "" Then
                ' The folder is named after the account, or after the contact when there is no
                ' account name. Characters not allowed or unwanted in paths become spaces. For
                ' example, "Acme: Sales/East" becomes "Acme  Sales East", the double-space pass
                ' turns that into "Acme Sales East", and the result is wrapped as "\Acme Sales
                ' East\".
                FolderName = Trim(MyNote.UserProperties.Item("Account Name").Value)
                If FolderName = "" Then
                    FolderName = Trim(MyNote.UserProperties.Item("Contact Name").Value)
                End If
                FolderName = Replace(FolderName, "'", " ")
                FolderName = Replace(FolderName, ":", " ")
                FolderName = Replace(FolderName, "\", " ")
                FolderName = Replace(FolderName, "/", " ")
                FolderName = Replace(FolderName, "'", " ")
                FolderName = Replace(FolderName, ",", " ")
                FolderName = Replace(FolderName, "  ", " ")
                FolderName = Replace(FolderName, "?", " ")
                FolderName = Replace(FolderName, "&", " ")
                FolderName = Replace(FolderName, "*", " ")
                FolderName = Replace(FolderName, vbCrLf, " ")
                FolderName = Replace(FolderName, vbTab, " ")
                FolderName = Replace(FolderName, "#", " ")
                FolderName = Replace(FolderName, "!", " ")
                FolderName = Replace(FolderName, "+", " ")
                FolderName = Replace(FolderName, "|", " ")
                FolderName = Replace(FolderName, "=", " ")
                FolderName = Replace(FolderName, "$", " ")
                FolderName = Replace(FolderName, "@", " ")
                FolderName = Replace(FolderName, ">", " ")
                FolderName = Replace(FolderName, "<", " ")
                FolderName = Replace(FolderName, "`", " ")
                FolderName = Replace(FolderName, """", " ")
                FolderName = Replace(FolderName, "%", " ")
                FolderName = Replace(FolderName, "~", " ")
                FolderName = Trim(FolderName)
                FolderName = "\" & FolderName & "\"

                If fnamePath <> "" Then fnamePath = fnamePath & FolderName
                If Not System.IO.Directory.Exists(fnamePath) Then System.IO.Directory.CreateDirectory(fnamePath)


                Dim FileCount As Double = 0
                ' Once the folder holds more than 49990 .eml files, the path is cleared, so this
                ' mail is attached by value rather than exported.
                FileCount = System.IO.Directory.GetFiles(fnamePath, "*.eml").Count
                If FileCount > 49990 Then fnamePath = ""

                ' The wrapped item supplies SentOn, Size, body format and the RFC822 SaveAs used
                ' below.
                Dim MyTempItem = rdoSession.GetRDOObjectFromOutlookObject(MySelectedItem)
                MyTempItem.Item = MySelectedItem
                If fnamePath <> "" Then
                    Dim VarFName As String
                    ' The file name joins account name, the word "-Sent-", contact name, subject,
                    ' the registry user name and the sent time, separated by hyphens. Periods are
                    ' also replaced so the only dot is the one before ".eml".
                    VarFName = Trim(MyNote.UserProperties.Item("Account Name").Value) & "-Sent-" & MyNote.UserProperties.Item("Contact Name").Value & "-" & MySelectedItem.Subject & "-" & MyUserName & "-" & CStr(MyTempItem.SentOn)
                    VarFName = Replace(VarFName, ":", " ")
                    VarFName = Replace(VarFName, "\", " ")
                    VarFName = Replace(VarFName, "/", " ")
                    VarFName = Replace(VarFName, "'", " ")
                    VarFName = Replace(VarFName, ",", " ")
                    VarFName = Replace(VarFName, ".", " ")
                    VarFName = Replace(VarFName, "  ", " ")
                    VarFName = Replace(VarFName, "?", " ")
                    VarFName = Replace(VarFName, "&", " ")
                    VarFName = Replace(VarFName, "*", " ")
                    VarFName = Replace(VarFName, vbCrLf, " ")
                    VarFName = Replace(VarFName, vbTab, " ")
                    VarFName = Replace(VarFName, "#", " ")
                    VarFName = Replace(VarFName, "!", " ")
                    VarFName = Replace(VarFName, "+", " ")
                    VarFName = Replace(VarFName, "|", " ")
                    VarFName = Replace(VarFName, "=", " ")
                    VarFName = Replace(VarFName, "$", " ")
                    VarFName = Replace(VarFName, "@", " ")
                    VarFName = Replace(VarFName, "`", " ")
                    VarFName = Replace(VarFName, """", " ")
                    VarFName = Replace(VarFName, "~", " ")
                    VarFName = Replace(VarFName, "'", " ")
                    VarFName = Replace(VarFName, "%", " ")
                    VarFName = Replace(VarFName, ">", " ")
                    VarFName = Replace(VarFName, "<", " ")
                    ' The name is cut to its first 200 characters before the folder path and
                    ' extension are added.
                    If Len(VarFName) >= 200 Then
                        VarFName = Mid(VarFName, 1, 200)
                    End If

                    MyTempItem.SaveAs(fnamePath & VarFName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                    ' Success is judged by the file existing after the save. The note then keeps
                    ' the folder-relative path, not the full path, and its body becomes a header
                    ' with attachment count and size followed by the mail body in matching format.
                    ' If the file is missing, the note falls back to attaching the mail.
                    If System.IO.File.Exists(fnamePath & VarFName & ".eml") Then
                    MyNote.UserProperties.Item("OneDriveAttachment").Value = FolderName & VarFName & ".eml"
                    If MyTempItem.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatHTML Then
                        MyNote.HTMLBody = "Attachments " & MyTempItem.Attachments.Count & "<BR>" & "File Size " & MyTempItem.Size & "<BR>" & MyTempItem.HTMLBody
                    Else
                        MyNote.Body = "Attachments " & MyTempItem.Attachments.Count & vbCrLf & "File Size " & MyTempItem.Size & vbCrLf & vbCrLf & MyTempItem.Body
                    End If
                    Else
                        MyNote.Attachments.Add(MySelectedItem, , Outlook.OlAttachmentType.olByValue)
                    End If
                    MyTempItem = Nothing
                Else
                    MyNote.Attachments.Add(MySelectedItem, , Outlook.OlAttachmentType.olByValue)
                End If
            Else
                MyNote.Attachments.Add(MySelectedItem, , Outlook.OlAttachmentType.olByValue)
            End If
            ' The note is shown for the user to review and save. It is not saved here.
            MyNote.Display()
        End If

        ' Logoff runs whenever the handler got past the selection check, whether or not a note was
        ' created.
        rdoSession.Logoff()
        rdoSession = Nothing
        MyNote = Nothing
        MySelectedItem = Nothing

    End Sub

End Class
