' Creates an Outlook contact or lead from the selected email and files a linked note with a copy
' of that email. One click handler does all the work: it picks the target folder from a dialog,
' fills the new item from the sender address and from lines of the email body, then looks up an
' existing account contact or inquiry to copy account fields from. It then creates a note that
' shares the contact's IDs. If a root path is set in the registry, it also saves the email as an
' .eml file in a per-account folder.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    Private Sub PictureBox8_Click(sender As Object, e As EventArgs) Handles PictureBox8.Click

        ' Any failing statement is skipped and the next one runs, so a missing folder or user
        ' property leaves the later steps running on empty or Nothing values.
        On Error Resume Next
        ' Only a mail item as the first selected entry goes on; any other kind of item ends the
        ' handler before anything is created.
        If TypeOf Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1) IsNot MailItem Then Exit Sub
        Dim mycontact As ContactItem = Nothing
        Dim newcontact As ContactItem = Nothing
        Dim myinquiry As PostItem = Nothing

        Dim myfolder As Microsoft.Office.Interop.Outlook.MAPIFolder

        ' FolderID and StoreID are class members that locate the root folder; the "Account
        ' Contacts" and "Notes" subfolders sit under it, and "Leads" sits under its parent.
        myfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

        Dim form As New ContactSelection
        form.ShowDialog()

        ' The modal dialog has closed by now, so the radio button holds the user's choice. Checked
        ' adds an account contact, anything else adds a lead.
        If form.RadioButton1.Checked = True Then 'Account Contact

            mycontact = myfolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact") ' New contact

        Else

            mycontact = myfolder.Parent.Folders("Leads").Items.Add("IPM.Contact.Lead") ' New Lead

        End If

        Dim myemail As Microsoft.Office.Interop.Outlook.MailItem = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)

        Dim mynote As PostItem = Nothing
        Dim myaccount As String = ""

        ' The late-bound RDO session supplies the raw item wrapper used later for SentOn, Size and
        ' SaveAs; it is logged off at the end.
        Dim myrdo = CreateObject("SalesOutlookOMG.RDOSession")
        myrdo.Logon()


        Me.myemail = myemail.SenderEmailAddress

        mycontact.Email1Address = myemail.SenderEmailAddress
        mycontact.FullName = myemail.SenderName

        Dim mycompanylen As Integer = 0
        Dim mycompanyend As Integer = 0

        mycompanylen = InStr(Me.myemail, "@")

        mycompanyend = InStr(Mid(Me.myemail, mycompanylen, Len(Me.myemail) - mycompanylen), ".") + mycompanylen

        ' Continuing the example, Mid(s, 4, 9 - 3 - 2) gives "acme". Without an "@", Mid gets
        ' start 0 and fails, so the statement is skipped and CompanyName keeps its value.
        mycontact.CompanyName = Mid(Me.myemail, mycompanylen + 1, mycompanyend - mycompanylen - 2)
        mycontact.UserProperties("Account Name").Value = mycontact.CompanyName

        Dim mybodysearch() As String

        ' The body is tested one CRLF-separated line at a time, so an address or phone number
        ' spread over several lines is not matched.
        mybodysearch = Split(myemail.Body, vbCrLf)

        Dim addressPattern As String = _
        "^ (?# beginning of line or sentence)" & _
        "(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)" & _
        "\s+(?<Street>.+?) (?# at least one space followed by any char at least once)" & _
        "\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)" & _
        "$ (?# end of line or sentence)"

        'reg expression to get a phone number from a line of text
        Dim phonePattern As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"
        Dim stringSearch As String = ""

        ' IgnorePatternWhitespace makes the literal spaces and (?# ) groups in both patterns act
        ' as comments. An address line must start with digits, then street text, with an optional
        ' Apt/Ste/Unit tail.
        Dim addressRegex As New Regex(addressPattern, RegexOptions.IgnorePatternWhitespace)
        Dim phoneRegex As New Regex(phonePattern, RegexOptions.IgnorePatternWhitespace)

        ' Each matching line overwrites the earlier one, so the last address and the last phone
        ' number in the body are the ones kept.
        For Each stringSearch In mybodysearch
            Dim addressMatch As Match = addressRegex.Match(stringSearch)
            Dim phoneMatch As Match = phoneRegex.Match(stringSearch)


            If addressMatch.Success Then
                mycontact.BusinessAddress = addressMatch.ToString
            End If

            If phoneMatch.Success Then
                mycontact.BusinessTelephoneNumber = phoneMatch.ToString
            End If

        Next

        ' Account number is the domain of the email address

        Dim strsearch As String

        ' Searches a named MAPI string property for the "@domain." fragment. In the example,
        ' Mid(s, 3, 9 - 3) gives "@acme.", so the filter becomes Like '%@acme.%'. Single quotes
        ' are doubled to keep the DASL string literal intact.
        strsearch = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(Mid(Me.myemail, mycompanylen, mycompanyend - mycompanylen), "'", "''") & "%'"

        If form.RadioButton1.Checked = True Then 'see if the account exists

            ' Find returns the first matching item or Nothing. The result decides below whether
            ' the inquiry is looked up by account name or by AccountID.
            newcontact = myfolder.Folders("Account Contacts").Items.Find(strsearch)

        Else

            newcontact = myfolder.Parent.Folders("Leads").Items.Find(strsearch)


        End If

        form.Close()


        If newcontact Is Nothing Then

            ' No matching contact exists, so the domain label ("acme") is used as the account name
            ' for the inquiry search.
            myaccount = Mid(Me.myemail, mycompanylen + 1, mycompanyend - mycompanylen - 2) ' account number

            myinquiry = myfolder.Items.Find("[Account Name] = '" & Replace(myaccount, "'", "''") & "'") ' we search through the inquiries to find the account

            If myinquiry Is Nothing Then 'not found so it is a new account

                ' Runs only when neither a contact nor an inquiry matched the domain.
                CheckContact(mybody, mycontact)

            End If

        Else

            ' An existing contact supplies its AccountID, and the inquiry is found by that ID
            ' rather than by name.
            myinquiry = myfolder.Items.Find("[AccountID]='" & Replace(CStr(newcontact.UserProperties("AccountID").Value), "'", "''") & "'")

        End If

        If myinquiry Is Nothing Then

        Else

            ' UserProperties.Find returns Nothing when the contact's form does not define the
            ' property; the following assignment then fails and is skipped.
            mycontact.UserProperties.Find("Account Name").Value = myinquiry.UserProperties("Account Name").Value
            mycontact.UserProperties.Find("AccountID").Value = myinquiry.UserProperties("AccountID").Value
            mycontact.UserProperties.Find("Inquiry Name").Value = myinquiry.Subject

            mycontact.UserProperties.Find("Inquiry ID").Value = myinquiry.UserProperties("Inquiry ID").Value
            mycontact.UserProperties.Find("Account Manager").Value = myinquiry.UserProperties("Account Manager").Value
            mycontact.UserProperties.Find("Team").Value = myinquiry.UserProperties("Team").Value
            mycontact.UserProperties.Find("Alignment").Value = myinquiry.UserProperties("Alignment").Value



            mycontact.CompanyName = myinquiry.UserProperties("Account Name").Value


            ' Inquiry phone and address are fallbacks, used only when no phone or address line was
            ' found in the body.
            If mycontact.BusinessTelephoneNumber = "" Then

                mycontact.BusinessTelephoneNumber = myinquiry.UserProperties("AccountPhone").Value


            End If

            If mycontact.BusinessAddress = "" Then

                mycontact.BusinessAddressStreet = myinquiry.UserProperties("AccountAddress1").Value
                mycontact.BusinessAddressCity = myinquiry.UserProperties("AccountCity").Value
                mycontact.BusinessAddressState = myinquiry.UserProperties("AccountState").Value
                mycontact.BusinessAddressPostalCode = myinquiry.UserProperties("Accountzip").Value
                mycontact.BusinessAddressCountry = myinquiry.UserProperties("AccountCountry").Value

            End If

        End If


        Dim myid As String
        ' The same ContactID is copied to the note below, linking the two items.
        myid = GenerateID()


        mycontact.UserProperties("ContactID").Value = myid
        mycontact.Display()


        mynote = myfolder.Folders("Notes").Items.Add("IPM.Post.Note")

        ' The note takes its account fields from the contact, so it carries the inquiry's values
        ' only if an inquiry was found.
        mynote.UserProperties("AccountID").Value = mycontact.UserProperties("AccountID").Value

        mynote.UserProperties("ContactID").Value = mycontact.UserProperties("ContactID").Value

        mynote.UserProperties("Account Name").Value = mycontact.UserProperties("Account Name").Value
        mynote.UserProperties("Contact Name").Value = mycontact.FullName
        mynote.UserProperties("Account Manager").Value = mycontact.UserProperties("Account Manager").Value
        mynote.UserProperties("Team").Value = mycontact.UserProperties("Team").Value
        mynote.UserProperties("Alignment").Value = mycontact.UserProperties("Alignment").Value
        mynote.UserProperties("Type").Value = "Email (Received)"
        mynote.Subject = myemail.Subject

        mynote.HTMLBody = myemail.HTMLBody

        Dim myregistry As Microsoft.Win32.RegistryKey
        myregistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim myusername, mysubdirectory As String
        myusername = myregistry.GetValue("UserName", "")
        Dim myFolderName As String = ""


        mysubdirectory = "" ' subdirectory
        mysubdirectory = myregistry.GetValue("OneDrivePath", "") ' root directory
        myregistry.Close()
        ' With no root path configured, the email is neither saved to disk nor attached to the
        ' note.
        If mysubdirectory <> "" Then

            'push file to the hard drive location
            'This is a part of filing the email item on the drive
            myFolderName = Trim(mynote.UserProperties.Item("Account Name").Value)
            ' An empty account name makes the folder fall back to the contact's name.
            If myFolderName = "" Then
                myFolderName = Trim(mynote.UserProperties.Item("Contact Name").Value)
            End If
            ' Characters that are not valid in a folder name are turned into spaces before the
            ' name is trimmed.
            myFolderName = Replace(myFolderName, "'", " ")
            myFolderName = Replace(myFolderName, ":", " ")
            myFolderName = Replace(myFolderName, "\", " ")
            myFolderName = Replace(myFolderName, "/", " ")
            myFolderName = Replace(myFolderName, "'", " ")
            myFolderName = Replace(myFolderName, ",", " ")
            myFolderName = Replace(myFolderName, "  ", " ")
            myFolderName = Replace(myFolderName, "?", " ")
            myFolderName = Replace(myFolderName, "&", " ")
            myFolderName = Replace(myFolderName, "*", " ")
            myFolderName = Replace(myFolderName, vbCrLf, " ")
            myFolderName = Replace(myFolderName, vbTab, " ")
            myFolderName = Replace(myFolderName, "#", " ")
            myFolderName = Replace(myFolderName, "!", " ")
            myFolderName = Replace(myFolderName, "+", " ")
            myFolderName = Replace(myFolderName, "|", " ")
            myFolderName = Replace(myFolderName, "=", " ")
            myFolderName = Replace(myFolderName, "$", " ")
            myFolderName = Replace(myFolderName, "@", " ")
            myFolderName = Replace(myFolderName, ">", " ")
            myFolderName = Replace(myFolderName, "<", " ")
            myFolderName = Replace(myFolderName, "`", " ")
            myFolderName = Replace(myFolderName, """", " ")
            myFolderName = Replace(myFolderName, "%", " ")
            myFolderName = Replace(myFolderName, "~", " ")
            myFolderName = Trim(myFolderName)
            ' The surrounding backslashes join the name between the root path and the file name,
            ' and the relative path stored later also starts with a backslash.
            myFolderName = "\" + myFolderName + "\"


            If mysubdirectory <> "" Then
                mysubdirectory = mysubdirectory + myFolderName
            End If

            If Not Directory.Exists(mysubdirectory) Then Directory.CreateDirectory(mysubdirectory)

            'if need to count the number of files here in the subdirectory
            'this gives us the number of items in our files
            Dim myfilecount As Double = 0
            myfilecount = Directory.GetFiles(mysubdirectory, "*.eml").Count
            ' A folder holding more than 49990 .eml files is not written to; clearing the path
            ' sends the email to the else branch, which attaches it to the note instead.
            If myfilecount > 49990 Then
                mysubdirectory = ""
            End If

            ' The RDO wrapper of the same mail supplies SentOn, Size and SaveAs in RFC 822 format.
            Dim myrdoitem = myrdo.GetRDOObjectFromOutlookObject(myemail)
            myrdoitem.Item = myemail


            If mysubdirectory <> "" Then
                ' Dots are also replaced in the file name, so the only dot left is the one in
                ' ".eml". Names longer than 200 characters are cut to 200 before the extension is
                ' added.
                Dim filename As String = Trim(mynote.UserProperties.Item("Account Name").Value) + "-Sent-" & mynote.UserProperties.Item("Contact Name").Value & "-" & myemail.Subject & "-" & myusername & "-" & CStr(myrdoitem.SentOn)
                filename = Replace(filename, ":", " ")
                filename = Replace(filename, "\", " ")
                filename = Replace(filename, "/", " ")
                filename = Replace(filename, "'", " ")
                filename = Replace(filename, ",", " ")
                filename = Replace(filename, ".", " ")
                filename = Replace(filename, "  ", " ")
                filename = Replace(filename, "?", " ")
                filename = Replace(filename, "&", " ")
                filename = Replace(filename, "*", " ")
                filename = Replace(filename, vbCrLf, " ")
                filename = Replace(filename, vbTab, " ")
                filename = Replace(filename, "#", " ")
                filename = Replace(filename, "!", " ")
                filename = Replace(filename, "+", " ")
                filename = Replace(filename, "|", " ")
                filename = Replace(filename, "=", " ")
                filename = Replace(filename, "$", " ")
                filename = Replace(filename, "@", " ")
                filename = Replace(filename, "`", " ")
                filename = Replace(filename, """", " ")
                filename = Replace(filename, "~", " ")
                filename = Replace(filename, "'", " ")
                filename = Replace(filename, "%", " ")
                filename = Replace(filename, ">", " ")
                filename = Replace(filename, "<", " ")
                If Len(filename) >= 200 Then
                    filename = Mid(filename, 1, 200)
                End If
                myrdoitem.SaveAs(mysubdirectory + filename + ".eml", Redemption.rdoSaveAsType.olRFC822)
                ' When the save left a file on disk, the note stores the path relative to the
                ' root. If no file was written, the email is embedded as an attachment instead.
                If File.Exists(mysubdirectory + filename + ".eml") Then
                    mynote.UserProperties.Item("OneDriveAttachment").Value = myFolderName + filename + ".eml"
                Else
                    mynote.Attachments.Add(myemail, , OlAttachmentType.olByValue)
                End If

                ' HTML format takes the HTML branch and anything else takes the plain-text branch.
                ' Both replace the body copied earlier with an attachment count, a size header and
                ' then the original body.
                If myrdoitem.BodyFormat = OlBodyFormat.olFormatHTML Then
                    mynote.HTMLBody = "Attachments " & myrdoitem.Attachments.Count & "<BR>" & "File Size " & myrdoitem.Size & "<BR>" & myrdoitem.HTMLBody
                Else
                    mynote.Body = "Attachments " & myrdoitem.Attachments.Count & vbCrLf & "File Size " & myrdoitem.Size & vbCrLf & vbCrLf & myrdoitem.Body
                End If

                myrdoitem = Nothing

            Else

                Dim attachments As Microsoft.Office.Interop.Outlook.Attachments = mynote.Attachments
                attachments.Add(myemail, , OlAttachmentType.olByValue)

            End If

        End If


        ' Both items are only displayed, not saved here, so the user decides whether to keep them.
        mynote.Display()
        mycontact.Display()

        mycontact = Nothing
        myrdo.Logoff()


    End Sub


End Class
