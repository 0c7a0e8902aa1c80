' Turns the first selected received email into a new contact, either an account contact or a lead,
' and into a note post that records that email. A dialog picks the contact kind, the sender fills
' name, address and a company guessed from the mail domain, and regexes scan the body for an
' address and a phone number. Account fields come from a post found through an existing
' same-domain contact, or by the domain name alone. When a registry path is set, the mail is saved
' as an .eml file under a per-account folder and linked from the note; otherwise it is attached. A
' late-bound RDO session lives from the start of the method to its end.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Net.Mail
Imports System.Text.RegularExpressions

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    Function CreateNewContact()
        ' Under On Error Resume Next, any statement that throws is skipped and the method carries
        ' on, so later steps may run on objects left as Nothing.
        On Error Resume Next
        If TypeOf Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1) IsNot Outlook.MailItem Then Exit Function

        Dim rdoContact As Outlook.ContactItem = Nothing
        Dim rdoContact2 As Outlook.ContactItem = Nothing
        Dim rdoPost As Outlook.PostItem = Nothing

        Dim mapiFolder As Outlook.MAPIFolder
        mapiFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

        ' ShowDialog is modal, so the radio buttons are read after the user closes it; they are
        ' read again before the form is closed further down.
        Dim contactselection = New ContactSelection
        contactselection.ShowDialog()
        If contactselection.RadioButton1.Checked = True Then
            ' The account-contact choice adds to a subfolder of the configured folder, while a
            ' lead goes into a sibling folder reached through Parent; each uses its own custom
            ' message class.
            rdoContact = mapiFolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")
        Else
            rdoContact = mapiFolder.Parent.Folders("Leads").Items.Add("IPM.Contact.Lead")
        End If

        Dim rdoMail As Outlook.MailItem
        Dim accountPost As Outlook.PostItem = Nothing
        Dim strTime As String = ""

        rdoMail = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)

        Dim rdoSession As Object
        ' The session is created by ProgID, logged on here and kept until the logoff at the end;
        ' it is only used to wrap the mail for saving as .eml.
        rdoSession = CreateObject("JalviLinOMG.RDOSession")
        rdoSession.Logon()

        myemail = rdoMail.SenderEmailAddress

        rdoContact.Email1Address = rdoMail.SenderEmailAddress
        rdoContact.FullName = rdoMail.SenderName
        Dim start As Integer = 0
        Dim finish As Integer = 0
        start = InStr(myemail, "@")
        finish = InStr(Mid(myemail, start, Len(myemail) - start), ".") + start

        rdoContact.CompanyName = Mid(myemail, start + 1, finish - start - 2)
        rdoContact.UserProperties("Account Name").Value = rdoContact.CompanyName
        Dim strArr() As String
        ' IgnorePatternWhitespace drops the literal spaces and (?#...) notes, so a line such as
        ' "123 Main Street" matches whole, with optional Apt, Ste or Unit text at the end.
        Dim myRegex As String = "^ (?# beginning of line or sentence)(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)\s+(?<Street>.+?) (?# at least one space followed by any char at least once)\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"
        ' The match includes the leading whitespace captured before the digits: "Call
        ' 555-123-4567" yields " 555-123-4567".
        Dim myRegex2 = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"
        Dim mystring As String = ""
        Dim myregx As Regex = New Regex(myRegex, RegexOptions.IgnorePatternWhitespace)
        Dim myregx2 As Regex = New Regex(myRegex2, RegexOptions.IgnorePatternWhitespace)
        ' Each CRLF-separated body line is tested on its own; a later matching line overwrites an
        ' earlier one, so the last address and phone found win.
        strArr = Split(rdoMail.Body, vbCrLf, , CompareMethod.Binary)
        For Each mystring In strArr
            Dim mymatch As Match = myregx.Match(mystring)
            Dim mymatch2 As Match = myregx2.Match(mystring)
            If mymatch.Success Then
                rdoContact.BusinessAddress = mymatch.ToString
            End If
            If mymatch2.Success Then
                rdoContact.BusinessTelephoneNumber = mymatch2.ToString
            End If
        Next

        Dim strFind As String
        strFind = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & _
Mid(myemail, start, finish - start) & "%'"
        If contactselection.RadioButton1.Checked = True Then
            rdoContact2 = mapiFolder.Folders("Account Contacts").Items.Find(strFind)
        Else
            rdoContact2 = mapiFolder.Parent.Folders("Leads").Items.Find(strFind)
        End If

        contactselection.Close()

        ' With no same-domain contact, an account post is searched by its Account Name equal to
        ' the domain word; if that also fails, CheckContact is given the contact instead.
        If rdoContact2 Is Nothing Then
            accountPost = mapiFolder.Items.Find("[Account Name] = '" & Mid(myemail, start + 1, finish - start - 2) & "'")
            If accountPost Is Nothing Then
                Call CheckContact(mybody, rdoContact)
            End If
        Else
            ' A matched contact leads to its account post through the shared AccountID value.
            accountPost = mapiFolder.Items.Find("[AccountID]='" & rdoContact2.UserProperties("AccountID").Value & "'")
        End If

        If accountPost Is Nothing Then
        Else
            rdoContact.UserProperties.Find("Account Name").Value = accountPost.UserProperties("Account Name").Value

            rdoContact.UserProperties.Find("AccountID").Value = accountPost.UserProperties("AccountID").Value
            rdoContact.UserProperties.Find("Inquiry Name").Value = accountPost.Subject
            rdoContact.UserProperties.Find("Inquiry ID").Value = accountPost.UserProperties("Inquiry ID").Value
            rdoContact.UserProperties.Find("Account Manager").Value = accountPost.UserProperties("Account Manager").Value
            rdoContact.UserProperties.Find("Team").Value = accountPost.UserProperties("Team").Value
            rdoContact.UserProperties.Find("Alignment").Value = accountPost.UserProperties("Alignment").Value
            rdoContact.CompanyName = accountPost.UserProperties("Account Name").Value
            ' Account phone and address fill in only when the body scan left these fields empty.
            If rdoContact.BusinessTelephoneNumber = "" Then rdoContact.BusinessTelephoneNumber = accountPost.UserProperties("AccountPhone").Value
            If rdoContact.BusinessAddress = "" Then
                rdoContact.BusinessAddressStreet = accountPost.UserProperties("AccountAddress1").Value
                rdoContact.BusinessAddressCity = accountPost.UserProperties("AccountCity").Value
                rdoContact.BusinessAddressState = accountPost.UserProperties("AccountState").Value
                rdoContact.BusinessAddressPostalCode = accountPost.UserProperties("Accountzip").Value
                rdoContact.BusinessAddressCountry = accountPost.UserProperties("AccountCountry").Value
            End If
        End If

        Dim contactID As String
        ' The new ContactID is stored on the contact first, so the note below can copy it.
        contactID = GenerateID()

        rdoContact.UserProperties("ContactID").Value = contactID
        rdoContact.Display()

        ' The note copies the account and contact keys from the contact, so it carries whatever
        ' account data was filled above, or none.
        rdoPost = mapiFolder.Folders("Notes").Items.Add("IPM.Post.Note")
        rdoPost.UserProperties("AccountID").Value = rdoContact.UserProperties("AccountID").Value
        rdoPost.UserProperties("ContactID").Value = rdoContact.UserProperties("ContactID").Value
        rdoPost.UserProperties("Account Name").Value = rdoContact.UserProperties("Account Name").Value
        rdoPost.UserProperties("Contact Name").Value = rdoContact.FullName
        rdoPost.UserProperties("Account Manager").Value = rdoContact.UserProperties("Account Manager").Value
        rdoPost.UserProperties("Team").Value = rdoContact.UserProperties("Team").Value
        rdoPost.UserProperties("Alignment").Value = rdoContact.UserProperties("Alignment").Value
        rdoPost.UserProperties("Type").Value = "Email (Received)"
        rdoPost.Subject = rdoMail.Subject
        rdoPost.HTMLBody = rdoMail.HTMLBody

        ' CreateSubKey opens the key, or creates it, under the current user; missing UserName or
        ' OneDrivePath values read as empty.
        Dim rdoReg As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim myusername As String = rdoReg.GetValue("UserName", "")
        Dim myOneDrive As String = ""
        myOneDrive = rdoReg.GetValue("OneDrivePath", "")
        rdoReg.Close()
        Dim AccountName As String
        ' Only with an archive path set is the mail saved or attached; with no path, the note
        ' keeps just the copied subject and HTML body.
        If myOneDrive <> "" Then
            AccountName = Trim(rdoPost.UserProperties("Account Name").Value)
            If AccountName = "" Then
                AccountName = Trim(rdoPost.UserProperties("Contact Name").Value)
            End If
            AccountName = Replace(AccountName, "'", " ")
            AccountName = Replace(AccountName, ":", " ")
            AccountName = Replace(AccountName, "\", " ")
            AccountName = Replace(AccountName, "/", " ")
            AccountName = Replace(AccountName, "'", " ")
            AccountName = Replace(AccountName, ",", " ")
            ' Each Replace call handles every non-overlapping match, and characters replaced later
            ' can still leave double spaces. For "A&B, Inc." the comma gives "A&B  Inc.", this
            ' line gives "A&B Inc.", and & gives "A B Inc.".
            AccountName = Replace(AccountName, "  ", " ")
            AccountName = Replace(AccountName, "?", " ")
            AccountName = Replace(AccountName, "&", " ")
            AccountName = Replace(AccountName, "*", " ")
            AccountName = Replace(AccountName, vbCrLf, " ")
            AccountName = Replace(AccountName, vbTab, " ")
            AccountName = Replace(AccountName, "#", " ")
            AccountName = Replace(AccountName, "!", " ")
            AccountName = Replace(AccountName, "+", " ")
            AccountName = Replace(AccountName, "|", " ")
            AccountName = Replace(AccountName, "=", " ")
            AccountName = Replace(AccountName, "$", " ")
            AccountName = Replace(AccountName, "@", " ")
            AccountName = Replace(AccountName, ">", " ")
            AccountName = Replace(AccountName, "<", " ")
            AccountName = Replace(AccountName, "`", " ")
            AccountName = Replace(AccountName, """", " ")
            AccountName = Replace(AccountName, "%", " ")
            AccountName = Replace(AccountName, "~", " ")
            AccountName = Trim(AccountName)
            ' The base path gets this appended directly, and the same text is stored below as the
            ' relative part.
            AccountName = "\" & AccountName & "\"
            If myOneDrive <> "" Then
                myOneDrive = myOneDrive & AccountName
            End If
            If Not System.IO.Directory.Exists(myOneDrive) Then
                System.IO.Directory.CreateDirectory(myOneDrive)
            End If
            Dim total As Double = 0
            ' Holding more than 49990 .eml files clears the path, which sends the mail to the
            ' attach-by-value branch below.
            total = System.IO.Directory.GetFiles(myOneDrive, "*.eml").Count
            If total > 49990 Then
                myOneDrive = ""
            End If
            ' The RDO wrapper supplies SentOn, SaveAs in RFC822 format, BodyFormat, Size and the
            ' attachment count.
            Dim rdomail2 As Object = rdoSession.GetRDOObjectFromOutlookObject(rdoMail)
            rdomail2.Item = rdoMail
            If myOneDrive <> "" Then
                Dim OneDriveName As String
                ' The file name joins account, "Sent", contact, subject, user name and sent time;
                ' dots are replaced too, so ".eml" is the only extension.
                OneDriveName = Trim(rdoPost.UserProperties("Account Name").Value) & "-Sent-" & rdoPost.UserProperties("Contact Name").Value & "-" & rdoMail.Subject & "-" & myusername & "-" & rdomail2.SentOn
                OneDriveName = Replace(OneDriveName, ":", " ")
                OneDriveName = Replace(OneDriveName, "\", " ")
                OneDriveName = Replace(OneDriveName, "/", " ")
                OneDriveName = Replace(OneDriveName, "'", " ")
                OneDriveName = Replace(OneDriveName, ",", " ")
                OneDriveName = Replace(OneDriveName, ".", " ")
                OneDriveName = Replace(OneDriveName, "  ", " ")
                OneDriveName = Replace(OneDriveName, "?", " ")
                OneDriveName = Replace(OneDriveName, "&", " ")
                OneDriveName = Replace(OneDriveName, "*", " ")
                OneDriveName = Replace(OneDriveName, vbCrLf, " ")
                OneDriveName = Replace(OneDriveName, vbTab, " ")
                OneDriveName = Replace(OneDriveName, "#", " ")
                OneDriveName = Replace(OneDriveName, "!", " ")
                OneDriveName = Replace(OneDriveName, "+", " ")
                OneDriveName = Replace(OneDriveName, "|", " ")
                OneDriveName = Replace(OneDriveName, "=", " ")
                OneDriveName = Replace(OneDriveName, "$", " ")
                OneDriveName = Replace(OneDriveName, "@", " ")
                OneDriveName = Replace(OneDriveName, "`", " ")
                OneDriveName = Replace(OneDriveName, """", " ")
                OneDriveName = Replace(OneDriveName, "~", " ")
                OneDriveName = Replace(OneDriveName, "'", " ")
                OneDriveName = Replace(OneDriveName, "%", " ")
                OneDriveName = Replace(OneDriveName, ">", " ")
                OneDriveName = Replace(OneDriveName, "<", " ")
                ' Truncation keeps 200 characters, so with ".eml" the file name is at most 204
                ' characters before the folder path.
                If Len(OneDriveName) >= 200 Then
                    OneDriveName = Mid(OneDriveName, 1, 200)
                End If

                rdomail2.SaveAs(myOneDrive & OneDriveName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                ' The relative path is recorded only when the saved file can be found afterwards;
                ' otherwise the mail is embedded in the note as an attachment.
                If File.Exists(myOneDrive & OneDriveName & ".eml") Then
                    rdoPost.UserProperties("OneDriveAttachment").Value = AccountName & OneDriveName & ".eml"
                Else
                    rdoPost.Attachments.Add(rdoMail, , Outlook.OlAttachmentType.olByValue)
                End If

                ' HTML bodies get <BR> breaks and others get CRLF. This replaces the body copied
                ' above.
                If rdomail2.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                    rdoPost.HTMLBody = "Attachments " & rdomail2.Attachments.Count & "<BR>" & "File Size " & rdomail2.Size & "<BR>" & rdomail2.HTMLBody
                Else
                    rdoPost.Body = "Attachments " & rdomail2.Attachments.Count & vbCrLf & "File Size " & rdomail2.Size & vbCrLf & vbCrLf & rdomail2.Body
                End If
                rdomail2 = Nothing
            Else
                rdoPost.Attachments.Add(rdoMail, , Outlook.OlAttachmentType.olByValue)
            End If

        End If
        ' Both items are shown for the user to edit and save; the session is then logged off and
        ' its COM reference released.
        rdoPost.Display()
        rdoContact.Display()
        rdoContact = Nothing
        rdoSession.Logoff()
        Marshal.ReleaseComObject(rdoSession)
        rdoSession = Nothing

    End Function
End Class
