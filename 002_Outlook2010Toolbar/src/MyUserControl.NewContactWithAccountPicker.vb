' Creates a new account contact from the sender of the mail selected in Outlook and records that
' mail as a note linked to the contact. The contact's name, email and company come from the
' sender, and its address and phone come from regex matches over the mail body. The user can then
' pick an account in a late-bound search dialog, and that account's fields are copied onto the
' contact. A generated contact ID is set, and a note post carrying the same linking fields is
' created. The mail is then either saved as an .eml file under a folder path read from the
' registry or attached to the note.
Imports Microsoft.Office.Interop
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools
Imports Microsoft.Win32
Imports System.Text.RegularExpressions

Imports Microsoft.Office.Interop.Outlook

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    Public Sub addcontactbackup()
        ' Every failing statement is skipped silently, so a missing folder or property does not
        ' stop the routine. Later lines then run on whatever was left unset.
        On Error Resume Next
        ' Only the first selected item is checked, and the routine goes on only when it is a mail
        ' item.
        If TypeOf Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1) IsNot Outlook.MailItem Then Exit Sub

        Dim ptRecontactItem As Outlook.ContactItem
        Dim ptcontactOnFolder As Outlook.ContactItem
        Dim ptmplogNewNoteItem As Outlook.PostItem
        Dim ptmapiFolder As Outlook.MAPIFolder


        ' FolderID and StoreID are class-level values, and they must already identify the root
        ' folder whose "Account Contacts" and "Notes" subfolders are used below.
        ptmapiFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        ptRecontactItem = ptmapiFolder.Folders("Account Contacts").items.Add("IPM.Contact.Account Contact")

        Dim enterpriseExplorer As Outlook.Explorer = Globals.ThisAddIn.Application.ActiveExplorer()
        Dim EnterpriseEmail As Outlook.MailItem = enterpriseExplorer.Selection.Item(1)
        Dim foundInquiry As Outlook.PostItem = Nothing
        ' myemail is a class member, so the sender address stays visible to other members after
        ' this routine.
        myemail = EnterpriseEmail.SenderEmailAddress
        ptRecontactItem.Email1Address = EnterpriseEmail.SenderEmailAddress
        ptRecontactItem.FullName = EnterpriseEmail.SenderName
        Dim loc1 As Integer
        Dim loc2 As Integer
        loc1 = InStr(myemail, "@")
        loc2 = InStr(Mid(myemail, loc1, Len(myemail) - loc1), ".") + loc1

        ptRecontactItem.CompanyName = Mid(myemail, loc1 + 1, loc2 - loc1 - 2)
        ptRecontactItem.UserProperties.Item("Account Name").Value = ptRecontactItem.CompanyName

        'code to find address and phone info from body
        Dim bodyline() As String
        ' The body is split on CRLF so that the ^ and $ anchors of the street pattern apply to
        ' each line rather than to the whole body.
        bodyline = Split(EnterpriseEmail.body, vbCrLf)
        Dim weburl As String
        Dim Email As String

        Dim body As String = EnterpriseEmail.body

        Dim street As String = "^ (?# beginning of line or sentence)(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)\s+(?<Street>.+?) (?# at least one space followed by any char at least once)\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"
        Dim PhonePattern As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"

        Dim bodyvar As String = ""
        ' IgnorePatternWhitespace makes the regex engine skip the literal spaces and the (?#...)
        ' notes in the street pattern, so the pattern reads as one unbroken expression.
        Dim l As Regex = New Regex(street, RegexOptions.IgnorePatternWhitespace)

        Dim Phone As Regex = New Regex(PhonePattern, RegexOptions.IgnorePatternWhitespace)


        ' Every line is tested against both patterns, and a later match overwrites an earlier one,
        ' so the last matching line in the body wins.
        For Each bodyvar In bodyline
            Dim m As Match = l.Match(bodyvar)
            Dim p As Match = Phone.Match(bodyvar)
            If m.Success = True Then
                ptRecontactItem.BusinessAddress = m.ToString
            End If
            If p.Success = True Then
                ' The phone match includes its leading (?:\s|^) part, so the stored number can
                ' start with the whitespace character that came before it.
                ptRecontactItem.BusinessTelephoneNumber = p.ToString
            End If

        Next


        nullify(bodyvar)
        nullify(weburl)
        nullify(Email)
        nullify(PhonePattern)
        nullify(street)
        nullify(body)
        nullify(l)
        nullify(Phone)


        Dim AcctVar As Integer
        AcctVar = MsgBox("Would you like to Search For an Account? ", MsgBoxStyle.YesNo, "JalviLin")
        If AcctVar = MsgBoxResult.Yes Then

            Dim MyLateBindingObjectRestrict As String
            MyLateBindingObjectRestrict = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f""" & " Like '%" & Mid(myemail, loc1, loc2 - loc1) & "%'"
            Dim MyLateBindingObjectpar As Object
            MyLateBindingObjectpar = CreateObject("ContactList.List")
            MyLateBindingObjectpar.storeid = StoreID
            MyLateBindingObjectpar.folderid = FolderID
            ptcontactOnFolder = ptmapiFolder.Folders("Account Contacts").items.Find(MyLateBindingObjectRestrict)

            ' If no contact in the folder matches the domain, the root folder is searched by
            ' Account Name. Only when that also fails is CheckContact called with the class member
            ' mybody.
            If ptcontactOnFolder Is Nothing Then
                foundInquiry = ptmapiFolder.Items.Find("[Account Name] = '" & Mid(myemail, loc1 + 1, loc2 - loc1 - 2) & "'")
                If foundInquiry Is Nothing Then

                    CheckContact(mybody, ptRecontactItem)
                Else
                    MyLateBindingObjectpar.restrictclause = "[Account Name] = '" & Mid(myemail, loc1 + 1, loc2 - loc1 - 2) & "'"
                End If
                foundInquiry = Nothing
            Else

                ' Single quotes in the company name are doubled so that the Jet-style restriction
                ' string stays well formed.
                MyLateBindingObjectpar.restrictclause = "[Account Name] = '" & Replace(ptcontactOnFolder.CompanyName, "'", "''") & "'"
            End If
            MyLateBindingObjectpar.searchany("Search Accounts", "Account List")
            Dim slist(1, 1) As Object
            ' When the dialog is cancelled, the account fields are left as they are and the
            ' routine goes on to create the contact ID and the note.
            If MyLateBindingObjectpar.DialogCancel = False Then
                slist = MyLateBindingObjectpar.slist
                If slist(0, 0) = "" Then
                    MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "JalviLin")
                    Exit Sub
                End If

                Dim myacct As Object
                ' Column 7 of the first row of the returned list is used as the entry ID of the
                ' chosen account post. It is resolved in the same store as the contact folder.
                myacct = slist(0, 7)
                Dim selectedInquiry As Outlook.PostItem = Globals.ThisAddIn.Application.Session.GetItemFromID(myacct, ptmapiFolder.StoreID)
                ptRecontactItem.UserProperties.Find("Account Name").Value = selectedInquiry.UserProperties.Item("Account Name").Value
                ptRecontactItem.UserProperties.Find("AccountID").Value = selectedInquiry.UserProperties.Item("AccountID").Value
                ptRecontactItem.UserProperties.Find("Inquiry Name").Value = selectedInquiry.Subject
                ptRecontactItem.UserProperties.Find("Inquiry ID").Value = selectedInquiry.UserProperties.Item("Inquiry ID").Value
                ptRecontactItem.UserProperties.Find("Account Manager").Value = selectedInquiry.UserProperties.Item("Account Manager").Value
                ptRecontactItem.UserProperties.Find("Team").Value = selectedInquiry.UserProperties.Item("Team").Value
                ptRecontactItem.UserProperties.Find("Alignment").Value = selectedInquiry.UserProperties.Item("Alignment").Value
                ptRecontactItem.CompanyName = selectedInquiry.UserProperties.Item("Account Name").Value
                ' The account's phone and address are used only when the body scan found none, so
                ' values parsed from the mail take priority.
                If ptRecontactItem.BusinessTelephoneNumber = "" Then
                    ptRecontactItem.BusinessTelephoneNumber = selectedInquiry.UserProperties.Item("AccountPhone").Value
                End If

                If ptRecontactItem.BusinessAddress = "" Then

                    ptRecontactItem.BusinessAddressStreet = selectedInquiry.UserProperties.Item("AccountAddress1").Value

                    ptRecontactItem.BusinessAddressCity = selectedInquiry.UserProperties.Item("AccountCity").Value

                    ptRecontactItem.BusinessAddressState = selectedInquiry.UserProperties.Item("AccountState").Value

                    ptRecontactItem.BusinessAddressPostalCode = selectedInquiry.UserProperties.Item("Accountzip").Value

                    ptRecontactItem.BusinessAddressCountry = selectedInquiry.UserProperties.Item("AccountCountry").Value

                End If

            End If
        End If
        Dim myid As String
        ' The ID is written before the note is built, because the note copies ContactID from the
        ' contact.
        myid = GenerateID()
        ptRecontactItem.UserProperties.Item("ContactID").Value = myid
        ptRecontactItem.display()
        ' The note takes AccountID, ContactID, Account Name, Account Manager, Team and Alignment
        ' from the contact, so the two items share the same linking values.
        ptmplogNewNoteItem = ptmapiFolder.Folders("Notes").items.Add("IPM.Post.Note")
        ptmplogNewNoteItem.UserProperties.Item("AccountID").Value = ptRecontactItem.UserProperties.Item("AccountID").Value
        ptmplogNewNoteItem.UserProperties.Item("ContactID").Value = ptRecontactItem.UserProperties.Item("ContactID").Value
        ptmplogNewNoteItem.UserProperties.Item("Account Name").Value = ptRecontactItem.UserProperties.Item("Account Name").Value
        ptmplogNewNoteItem.UserProperties.Item("Contact Name").Value = ptRecontactItem.FullName
        ptmplogNewNoteItem.UserProperties.Item("Account Manager").Value = ptRecontactItem.UserProperties.Item("Account Manager").Value
        ptmplogNewNoteItem.UserProperties.Item("Team").Value = ptRecontactItem.UserProperties.Item("Team").Value
        ptmplogNewNoteItem.UserProperties.Item("Alignment").Value = ptRecontactItem.UserProperties.Item("Alignment").Value
        ptmplogNewNoteItem.UserProperties.Item("Type").Value = "Email (Received)"

        ptmplogNewNoteItem.Subject = EnterpriseEmail.Subject
        ptmplogNewNoteItem.HTMLBody = EnterpriseEmail.HTMLBody


        Dim Key1 As RegistryKey
        ' CreateSubKey opens the key, or creates it if it is absent, so GetValue always has a key
        ' to read. A missing value falls back to "".
        Key1 = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim MyData As String = ""
        ' Retrieve data from the key
        MyData = CStr(Key1.GetValue("OneDrivePath", ""))
        Key1.Close()
        ' IF OneDrive Then
        If MyData <> "" Then
            Dim myitem As Object
            ' The mail is wrapped in a late-bound COM object whose SaveAs writes it out in RFC 822
            ' (.eml) form.
            myitem = CreateObject("JalviLinOMG.SafeMailItem")
            myitem.Item = EnterpriseEmail
            Dim mysaveitemname As String
            mysaveitemname = ptmplogNewNoteItem.UserProperties.Item("Account Name").Value & "-" & ptmplogNewNoteItem.UserProperties.Item("Contact Name").Value & "-" & myitem.Subject & "-" & "Received-" & ptmplogNewNoteItem.UserProperties.Item("Account Manager").Value & "-" & myitem.EntryID
            ' These replacements turn characters that Windows does not allow in file names, along
            ' with a few others, into spaces, so the built name can be used as a file name.
            mysaveitemname = Replace(mysaveitemname, ":", " ")
            mysaveitemname = Replace(mysaveitemname, "\", " ")
            mysaveitemname = Replace(mysaveitemname, "'", " ")
            mysaveitemname = Replace(mysaveitemname, ",", " ")
            mysaveitemname = Replace(mysaveitemname, ".", " ")
            mysaveitemname = Replace(mysaveitemname, "  ", " ")
            mysaveitemname = Replace(mysaveitemname, "?", " ")
            mysaveitemname = Replace(mysaveitemname, "&", " ")
            mysaveitemname = Replace(mysaveitemname, "*", " ")
            mysaveitemname = Replace(mysaveitemname, "/", " ")
            mysaveitemname = Replace(mysaveitemname, """", " ")
            mysaveitemname = Replace(mysaveitemname, "<", " ")
            mysaveitemname = Replace(mysaveitemname, ">", " ")
            mysaveitemname = Replace(mysaveitemname, "|", " ")
            ' The name is cut to 200 characters before the folder path and ".eml" are added.
            If Len(mysaveitemname) >= 200 Then
                mysaveitemname = Mid(mysaveitemname, 1, 200)
            End If
            myitem.SaveAs(MyData & "\" & mysaveitemname & ".eml", Redemption.rdoSaveAsType.olRFC822)

            ' If the file is there after the save, the note stores only the file name. Otherwise
            ' the routine falls back to attaching the mail to the note.
            If System.IO.File.Exists(MyData & "\" & mysaveitemname & ".eml") Then
                ptmplogNewNoteItem.UserProperties.Item("OneDriveAttachment").Value = mysaveitemname & ".eml"
            Else
                ptmplogNewNoteItem.Attachments.Add(EnterpriseEmail)
            End If
            myitem = Nothing
        Else

            ' Without a configured path, the mail itself is always attached to the note.
            Dim noteAttachments As Outlook.Attachments
            noteAttachments = ptmplogNewNoteItem.Attachments
            noteAttachments.Add(EnterpriseEmail)
            noteAttachments = Nothing
        End If
        ptmplogNewNoteItem.Display()
        ' The contact is displayed again after the note, which brings its window back in front of
        ' the note.
        ptRecontactItem.Display()
        ptRecontactItem = Nothing

    End Sub


End Class
