' Files the first selected email against the current opportunity, contact or account by creating a
' note in that record's Notes folder. It relies on the class's FolderID, StoreID and
' MyCurrentOpptID, MyCurrentContactID and MyCurrentAccountID values being set before the click.
' The note copies link IDs and names from the matched record, along with the email's subject and
' body. If the registry holds an OneDrivePath, the email is saved as an .eml file in a per-account
' folder and the note keeps its relative path. Otherwise, or when that folder is full or the save
' fails, the email is attached to the note. The note is then shown.
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

#Region "Move Email to Account"
    Private Sub PictureBox3_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox3.Click
        ' Any failing call is skipped and the next line runs. With no linked record or a missing
        ' property, the handler carries on with Nothing or empty values.
        On Error Resume Next
        Dim LinkID As String : LinkID = ""
        Dim LinkItem As Object : LinkItem = Nothing
        Dim Note As Outlook.PostItem : Note = Nothing
        Dim RecordType As String : RecordType = ""
        Dim Email As Outlook.MailItem
        ' The folder holding account records comes from FolderID and StoreID. If this lookup
        ' fails, AccountFolder stays Nothing, every later Find errors and is skipped, and LinkItem
        ' stays Nothing, so no note is made.
        Dim AccountFolder As Outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        ' Only the first selected item is used. If nothing is selected or the item is not a mail
        ' item, the assignment fails and Email keeps its default of Nothing.
        Email = Globals.ThisAddIn.Application.ActiveExplorer().Selection.Item(1)
        If Email Is Nothing Then Exit Sub
        Dim NSObjSes As Object
        ' This late-bound session is created only after an email is confirmed, and it is logged
        ' off at the end whether or not a note was made. It supplies the wrapper used for SentOn,
        ' Size and the RFC822 save.
        NSObjSes = CreateObject("SalesOutlookOMG.RDOSession")
        NSObjSes.logon()
        ' The most specific record wins: opportunity, then contact, then account. If all three IDs
        ' are empty, RecordType stays "" and no note is created.
        If MyCurrentOpptID <> "" Then
            LinkID = MyCurrentOpptID
            RecordType = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            LinkID = MyCurrentContactID
            RecordType = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            LinkID = MyCurrentAccountID
            RecordType = "Account Profiles"
        End If
        ' Account records are searched in AccountFolder itself, while contacts and opportunities
        ' are searched in its named subfolders.
        If RecordType = "Account Profiles" Then
            LinkItem = AccountFolder.Items.Find("[AccountID] = '" & LinkID & "'")
        ElseIf RecordType = "Account Contacts" Then
            LinkItem = AccountFolder.Folders.Item("Account Contacts").Items.Find("[ContactID] = '" & LinkID & "'")
            ' When a contact is not found under the account, the Leads folder beside the account
            ' folder is searched with the same ContactID.
            If TypeName(LinkItem) = "Nothing" Then
                LinkItem = AccountFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & LinkID & "'")
            End If
        ElseIf RecordType = "Opportunities" Then
            LinkItem = AccountFolder.Folders.Item("Opportunities").Items.Find("[OppID] = '" & LinkID & "'")
        End If
        ' TypeName is "Nothing" both when Find matches no item and when the Find line itself
        ' failed and was skipped.
        If TypeName(LinkItem) <> "Nothing" Then
            ' All three current IDs are copied, including empty ones, so the note carries the same
            ' linkage as the current selection.
            Note = AccountFolder.Folders("Notes").Items.Add("IPM.Post.Note")
            Note.UserProperties("AccountID").Value = MyCurrentAccountID
            Note.UserProperties("ContactID").Value = MyCurrentContactID
            Note.UserProperties("OppID").Value = MyCurrentOpptID
            Note.UserProperties("NSAccountID").Value = LinkItem.UserProperties("NSAccountID").Value
            Note.UserProperties("NSContactID").Value = LinkItem.UserProperties("NSContactID").Value
            Note.UserProperties("NSOppID").Value = LinkItem.UserProperties("NSOppID").Value
            ' A contact item holds company and full name as built-in properties, while the other
            ' record types hold them as user properties.
            If RecordType = "Account Contacts" Then
                Dim tempcontact As Outlook.ContactItem : tempcontact = Nothing
                tempcontact = LinkItem
                Note.UserProperties("Account Name").Value = tempcontact.CompanyName
                Note.UserProperties("Contact Name").Value = tempcontact.FullName
                tempcontact = Nothing
            Else
                Note.UserProperties("Account Name").Value = LinkItem.userproperties("Account Name").value
                Note.UserProperties("Contact Name").Value = LinkItem.userproperties("Contact Name").value
            End If
            ' If the linked item lacks one of these user properties, that line fails and is
            ' skipped, and the note's property keeps its default.
            Note.UserProperties("Opportunity Name").Value = LinkItem.userproperties("Opportunity Name").value
            Note.UserProperties("Account Manager").Value = LinkItem.userproperties("Account Manager").value
            Note.UserProperties("Team").Value = LinkItem.userproperties("Team").value
            Note.UserProperties("Alignment").Value = LinkItem.userproperties("Alignment").value
            Note.UserProperties("Activity Date").Value = Now()
            Note.UserProperties("Type").Value = "Email (Received)"
            Note.Subject = Email.Subject
            ' This body is replaced later by a summary version when the email is saved to disk.
            Note.HTMLBody = Email.HTMLBody
            Dim regkey As Microsoft.Win32.RegistryKey
            ' CreateSubKey opens the key or creates it, so reading values is possible even on
            ' first run. Missing values come back as "".
            regkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            Dim Username As String = CStr(regkey.GetValue("UserName", ""))
            Dim OneDriveDirectory As String = ""
            Dim FolderName As String = ""
            Dim OneDriveFolder As String = ""
            OneDriveDirectory = CStr(regkey.GetValue("OneDrivePath", ""))
            regkey.Close()
            ' An empty path means the email is always attached to the note.
            If OneDriveDirectory <> "" Then
                ' One folder per account. The contact name is used when the account name is blank.
                FolderName = Trim(Note.UserProperties("Account Name").Value)
                If FolderName = "" Then
                    FolderName = Trim(Note.UserProperties("Contact Name").Value)
                End If

                ' Unsafe path characters become spaces, and a double space is collapsed once. For
                ' example, "A/B: Co" becomes "A/B  Co", then "A B  Co", then "A B Co". Periods are
                ' kept in folder names.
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

                ' Surrounding backslashes let the directory, folder and file name be joined
                ' without extra separators. For example, "C:\Docs" & "\Acme\" & name & ".eml"
                ' gives a full path. The stored relative path also starts with "\".
                FolderName = "\" & FolderName & "\"

                If OneDriveDirectory <> "" Then
                    OneDriveFolder = OneDriveDirectory & FolderName
                End If
                If Not System.IO.Directory.Exists(OneDriveFolder) Then 'if it doesn't exist
                    System.IO.Directory.CreateDirectory(OneDriveFolder) 'Create now.
                End If
                Dim FileCount As Double = 0
                ' A folder holding more than 49990 .eml files is treated as full. OneDriveFolder
                ' is cleared, so the email is attached instead of saved.
                FileCount = System.IO.Directory.GetFiles(OneDriveFolder, "*.eml").Count
                If FileCount > 49990 Then
                    OneDriveFolder = ""
                End If
                Dim SaveAsName As String = ""
                Dim MailItemAs As Object
                MailItemAs = NSObjSes.GetRDOObjectFromOutlookObject(Email)
                MailItemAs.Item = Email
                If OneDriveFolder <> "" Then
                    ' Periods are replaced, so the only dot left is the one in the ".eml"
                    ' extension.
                    SaveAsName = Trim(Note.UserProperties("Account Name").Value) & "-Sent-" & Note.UserProperties("Contact Name").Value & "-" & Email.Subject & "-" & Username & "-" & MailItemAs.SentOn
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
                    SaveAsName = Replace(SaveAsName, """", " ")
                    SaveAsName = Replace(SaveAsName, "~", " ")
                    SaveAsName = Replace(SaveAsName, "'", " ")
                    SaveAsName = Replace(SaveAsName, "%", " ")
                    SaveAsName = Replace(SaveAsName, ">", " ")
                    SaveAsName = Replace(SaveAsName, "<", " ")
                    ' A name of 250 characters is cut to its first 200, which bounds the final
                    ' path length before the ".eml" extension is added.
                    If Len(SaveAsName) >= 200 Then
                        SaveAsName = Mid(SaveAsName, 1, 200)
                    End If
                    MailItemAs.SaveAs(OneDriveFolder & SaveAsName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                    ' The file's existence decides the outcome. A saved file gives the note a
                    ' relative path such as "\Acme\Acme-Sent-Jo Lee-....eml", and a failed save
                    ' attaches the email by value instead.
                    If System.IO.File.Exists(OneDriveFolder & SaveAsName & ".eml") Then
                        Note.UserProperties("OneDriveAttachment").Value = FolderName & SaveAsName & ".eml"
                    Else
                        Note.Attachments.Add(Email, , Outlook.OlAttachmentType.olByValue)
                    End If
                    ' The body written earlier is replaced with a header giving the attachment
                    ' count and size, followed by the original body, in the email's own format.
                    If MailItemAs.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                        Note.HTMLBody = "Attachments " & MailItemAs.Attachments.Count & "<BR>" &
                                        "File Size " & MailItemAs.Size & "<BR>" & MailItemAs.HTMLBody
                    Else
                        Note.Body = "Attachments " & MailItemAs.Attachments.Count & vbCrLf &
                                    "File Size " & MailItemAs.Size & vbCrLf & vbCrLf & MailItemAs.Body
                    End If
                    MailItemAs = Nothing
                Else
                    ' Reached when the account folder already holds too many .eml files.
                    Note.Attachments.Add(Email, , Outlook.OlAttachmentType.olByValue)
                End If
            Else
                ' Reached when no directory path is set in the registry.
                Note.Attachments.Add(Email, , Outlook.OlAttachmentType.olByValue)
            End If
            ' The note is shown to the user and is not saved by this handler.
            Note.Display()
        End If
        ' This runs for every email that got past the selection check, including when no linked
        ' record was found.
        NSObjSes.Logoff()
        NSObjSes = Nothing
        Note = Nothing
        Email = Nothing
    End Sub
#End Region 'Move to Selected Account

End Class
