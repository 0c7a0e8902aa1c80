' Files the mail selected in the active explorer as a note against the account, contact or
' opportunity whose IDs the form region currently shows. Note_Click finds the matching record in
' the form region's folder and creates a note in its Notes subfolder. It copies the record's
' identifiers and names into the note's user properties. When a OneDrive path is set in the
' registry, the mail is saved as an .eml file under a per-account folder and the note stores its
' relative path; otherwise, or when saving fails, the mail is embedded in the note as an
' attachment.
Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Partial Public Class SalesOutlookFormRegion
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    ''' <summary>
    ''' Because of On Error Resume Next, any failing statement is skipped and the handler carries
    ''' on, which is what the later Err.Clear and Err.Number check around SaveAs rely on.
    ''' </summary>
    Private Sub Note_Click(sender As Object, e As EventArgs) Handles Note.Click
        On Error Resume Next

        Dim strThisItemID As String = ""
        Dim objThisItem As Object = Nothing
        Dim objNote As Outlook.PostItem = Nothing
        Dim RecordType = ""

        ' The form region's FolderID and StoreID locate the account folder, whose Account
        ' Contacts, Opportunities and Notes subfolders are used below.
        Dim objThisFolder As Outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        Dim objThisMailItem As Outlook.MailItem = Globals.ThisAddIn.Application.ActiveExplorer.Selection(1)
        ' Creates a COM session object by its ProgID and logs it on, so the selected mail can
        ' later be wrapped for .eml export; it is logged off at the end whether or not a record
        ' was found.
        Dim objRDOSession As Object = CreateObject("SalesOutlookOMG.RDOSession")
        objRDOSession.Logon()

        ' The account and contact IDs are refreshed from the text boxes, while the opportunity ID
        ' is used as already held in MyCurrentOpptID.
        MyCurrentAccountID = CurrentAID.Text
        MyCurrentContactID = CurrentCID.Text

        ' The most specific ID wins: opportunity, then contact, then account. For example, an
        ' empty opportunity ID with contact ID C1 searches Account Contacts for [ContactID] =
        ' 'C1'.
        If MyCurrentOpptID <> "" Then
            strThisItemID = MyCurrentOpptID
            RecordType = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            strThisItemID = MyCurrentContactID
            RecordType = "Account Contacts"

        ElseIf MyCurrentAccountID <> "" Then
            strThisItemID = MyCurrentAccountID
            RecordType = "Account Profiles"
        End If


        If RecordType = "Account Profiles" Then
            objThisItem = objThisFolder.Items.Find("[AccountID] = '" & strThisItemID & "'")
        ElseIf RecordType = "Account Contacts" Then
            objThisItem = objThisFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & strThisItemID & "'")
        ElseIf RecordType = "Opportunities" Then
            objThisItem = objThisFolder.Folders("Opportunities").Items.Find("[OppID] = '" & strThisItemID & "'")
        End If

        ' Find returns Nothing when no item matches, and then no note is created.
        If TypeName(objThisItem) <> "Nothing" Then
            objNote = objThisFolder.Folders("Notes").Items.Add("IPM.Post.Note")

            objNote.UserProperties("AccountID").Value = MyCurrentAccountID
            objNote.UserProperties("ContactID").Value = MyCurrentContactID
            objNote.UserProperties("OppID").Value = MyCurrentOpptID
            ' The NS identifiers come from the matched record, not from the form, so the note
            ' links to the same external records.
            objNote.UserProperties("NSAccountID").Value = objThisItem.UserProperties("NSAccountID").Value
            objNote.UserProperties("NSContactID").Value = objThisItem.UserProperties("NSContactID").Value
            objNote.UserProperties("NSOppID").Value = objThisItem.UserProperties("NSOppID").Value
            ' Contact items carry company and full name as built-in properties, so they are read
            ' there instead of from user properties.
            If RecordType = "Account Contacts" Then
                Dim objThisContact As Outlook.ContactItem = Nothing
                objThisContact = TryCast(objThisItem, Outlook.ContactItem)

                objNote.UserProperties("Account Name").Value = objThisContact.CompanyName
                objNote.UserProperties("Contact Name").Value = objThisContact.FullName
                objThisContact = Nothing

            Else
                objNote.UserProperties("Account Name").Value = objThisItem.userproperties("Account Name").value
                objNote.UserProperties("Contact Name").Value = objThisItem.userproperties("Contact Name").value
            End If
            objNote.UserProperties("Opportunity Name").Value = objThisItem.userproperties("Opportunity Name").value

            objNote.UserProperties("Account Manager").Value = objThisItem.userproperties("Account Manager").value
            objNote.UserProperties("Team").Value = objThisItem.userproperties("Team").value
            objNote.UserProperties("Alignment").Value = objThisItem.userproperties("Alignment").value
            objNote.UserProperties("Activity Date").Value = Now
            objNote.UserProperties("Type").Value = "Email (Received)"

            objNote.Subject = objThisMailItem.Subject
            objNote.HTMLBody = objThisMailItem.HTMLBody

            Dim RegKey As RegistryKey
            ' CreateSubKey opens the key or creates it, so a missing UserName or OneDrivePath
            ' yields the empty-string default.
            RegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            Dim UserName As String = RegKey.GetValue("UserName", "")
            Dim OneDrivePath = ""
            Dim Attachmentpath = ""
            OneDrivePath = RegKey.GetValue("OneDrivePath", "")
            RegKey.Close()

            ' With no OneDrive path configured, the mail is embedded in the note by value.
            If OneDrivePath <> "" Then
                ' The subfolder is named after Account Name, falling back to Contact Name.
                ' Characters unsafe in paths become spaces. Doubled spaces are collapsed only
                ' once, before the later replacements, so "A & B" becomes "A   B" and the folder
                ' part is "\A   B\". Periods are kept here.
                Attachmentpath = Trim(objNote.UserProperties("Account Name").Value)
                If Attachmentpath = "" Then
                    Attachmentpath = Trim(objNote.UserProperties("Contact Name").Value)
                End If
                Attachmentpath = Replace(Attachmentpath, "'", " ")
                Attachmentpath = Replace(Attachmentpath, ":", " ")
                Attachmentpath = Replace(Attachmentpath, "\", " ")
                Attachmentpath = Replace(Attachmentpath, "/", " ")
                Attachmentpath = Replace(Attachmentpath, "'", " ")
                Attachmentpath = Replace(Attachmentpath, ",", " ")
                Attachmentpath = Replace(Attachmentpath, "  ", " ")

                Attachmentpath = Replace(Attachmentpath, "?", " ")
                Attachmentpath = Replace(Attachmentpath, "&", " ")
                Attachmentpath = Replace(Attachmentpath, "*", " ")
                Attachmentpath = Replace(Attachmentpath, vbCrLf, " ")
                Attachmentpath = Replace(Attachmentpath, vbTab, " ")
                Attachmentpath = Replace(Attachmentpath, "#", " ")
                Attachmentpath = Replace(Attachmentpath, "!", " ")
                Attachmentpath = Replace(Attachmentpath, "+", " ")
                Attachmentpath = Replace(Attachmentpath, "|", " ")
                Attachmentpath = Replace(Attachmentpath, "=", " ")
                Attachmentpath = Replace(Attachmentpath, "$", " ")
                Attachmentpath = Replace(Attachmentpath, "@", " ")
                Attachmentpath = Replace(Attachmentpath, ">", " ")
                Attachmentpath = Replace(Attachmentpath, "<", " ")
                Attachmentpath = Replace(Attachmentpath, "`", " ")
                Attachmentpath = Replace(Attachmentpath, Chr(34), " ")
                Attachmentpath = Replace(Attachmentpath, "%", " ")
                Attachmentpath = Replace(Attachmentpath, "~", " ")
                Attachmentpath = Trim(Attachmentpath)
                Attachmentpath = "\" & Attachmentpath & "\"

                If OneDrivePath <> "" Then
                    OneDrivePath = OneDrivePath & Attachmentpath
                End If

                ' CreateDirectory also creates any missing parent folders.
                If Not System.IO.Directory.Exists(OneDrivePath) Then

                    System.IO.Directory.CreateDirectory(OneDrivePath)
                End If
                Dim NumFiles As Double = 0
                NumFiles = Directory.GetFiles(OneDrivePath, "*.eml").Count

                ' A folder already holding more than 49990 .eml files clears the path, so the mail
                ' is embedded in the note instead.
                If NumFiles > 49990 Then
                    OneDrivePath = ""

                End If

                ' The mail is wrapped in the session's own object, which supplies SentOn, Size and
                ' the RFC822 SaveAs used below.
                Dim objThisMailMessage As Object = objRDOSession.GetRDOObjectFromOutlookObject(objThisMailItem)
                objThisMailMessage.Item = objThisMailItem

                If OneDrivePath <> "" Then
                    ' The file name joins account, "-Sent-", contact, subject, user name and sent
                    ' time. Periods are also replaced, so the only dot in the final path is the
                    ' .eml extension.
                    Dim SaveAsName As String = Trim(objNote.UserProperties("Account Name").Value) & "-Sent-" & objNote.UserProperties("Contact Name").Value & "-" & objThisMailItem.Subject & "-" & UserName & "-" & CStr(objThisMailMessage.SentOn)

                    SaveAsName = Replace(SaveAsName, ":", " ")
                    SaveAsName = Replace(SaveAsName, "\", " ")
                    SaveAsName = Replace(SaveAsName, "/", " ")
                    SaveAsName = Replace(SaveAsName, "'", " ")
                    SaveAsName = Replace(SaveAsName, ",", " ")
                    SaveAsName = Replace(SaveAsName, ".", " ")
                    SaveAsName = Replace(SaveAsName, "  ", " ")

                    SaveAsName = Replace(SaveAsName, "?", " ")
                    SaveAsName = Replace(SaveAsName, "&", " ")
                    SaveAsName = Replace(SaveAsName, "*", " ")
                    SaveAsName = Replace(SaveAsName, vbCrLf, " ")
                    SaveAsName = Replace(SaveAsName, vbTab, " ")
                    SaveAsName = Replace(SaveAsName, "#", " ")
                    SaveAsName = Replace(SaveAsName, "!", " ")
                    SaveAsName = Replace(SaveAsName, "+", " ")
                    SaveAsName = Replace(SaveAsName, "|", " ")
                    SaveAsName = Replace(SaveAsName, "=", " ")
                    SaveAsName = Replace(SaveAsName, "$", " ")
                    SaveAsName = Replace(SaveAsName, "@", " ")
                    SaveAsName = Replace(SaveAsName, "`", " ")
                    SaveAsName = Replace(SaveAsName, Chr(34), " ")
                    SaveAsName = Replace(SaveAsName, "~", " ")
                    SaveAsName = Replace(SaveAsName, "'", " ")
                    SaveAsName = Replace(SaveAsName, "%", " ")

                    SaveAsName = Replace(SaveAsName, ">", " ")
                    SaveAsName = Replace(SaveAsName, "<", " ")
                    ' Names of 200 characters or more are cut to the first 200; the folder path
                    ' and ".eml" are added after the cut.
                    If Len(SaveAsName) >= 200 Then SaveAsName = Mid(SaveAsName, 1, 200)

                    ' Clearing Err first makes the following check reflect only the SaveAs call.
                    Err.Clear()
                    objThisMailMessage.SaveAs(OneDrivePath & SaveAsName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                    ' If the file could not be written, the note falls back to an embedded copy of
                    ' the mail.
                    If Err.Number <> 0 Then
                        objNote.Attachments.Add(objThisMailItem, , OlAttachmentType.olByValue)
                    Else

                    ' Only the folder part and file name are stored, not the OneDrive root, so the
                    ' reference is relative to each user's own OneDrivePath.
                    objNote.UserProperties("OneDriveAttachment").Value = Attachmentpath & SaveAsName & ".eml"

                    ' The saved mail's body is copied into the note, prefixed with its attachment
                    ' count and size, using <BR> for HTML and line breaks for other formats.
                    If objThisMailMessage.BodyFormat = OlBodyFormat.olFormatHTML Then
                        objNote.HTMLBody = "Attachments " & objThisMailMessage.Attachments.Count & "<BR>" & "File Size " & objThisMailMessage.Size & "<BR>" & objThisMailMessage.HTMLBody
                    Else
                        objNote.Body = "Attachments " & objThisMailMessage.Attachments.Count & vbCrLf & "File Size " & objThisMailMessage.Size & vbCrLf & vbCrLf & objThisMailMessage.Body
                    End If
                    End If
                    objThisMailMessage = Nothing
                Else
                    ' olByValue embeds a copy of the mail in the note.
                    objNote.Attachments.Add(objThisMailItem, , OlAttachmentType.olByValue)
                End If
            Else
                objNote.Attachments.Add(objThisMailItem, , OlAttachmentType.olByValue)
            End If

            ' The note is shown to the user rather than saved here.
            objNote.Display()

        End If
        ' The session is released on every path, including when no matching record was found.
        objRDOSession.Logoff()
        objRDOSession = Nothing
        objNote = Nothing
        objThisMailItem = Nothing

    End Sub

End Class
