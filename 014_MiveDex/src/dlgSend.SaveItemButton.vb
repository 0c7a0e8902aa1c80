' Files the message held in oSafeCurMail into an Outlook store whose folder and store IDs are read
' from the registry, as a post note linked to an account or contact record. The selected grid row
' picks the record: with search text present, cell 6 holds an entry ID; otherwise cell 0 is
' matched against items in "Account Contacts". When nothing matches, the user may create a contact
' from the sender and the open message's body, and a note for it goes to "Notes". Otherwise the
' CreateNote block copies the record's link fields into a new note, after checking the message was
' not already filed. Every path ends at OnlyAdd, which hides, closes and disposes the dialog.
Imports MiveDex.Mapping
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Outlook

Partial Public Class dlgSend
    Inherits Form

    Sub SaveitemButton()

        Dim olapp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim ns As [Outlook]._NameSpace
        Dim td As Folder
        Dim InsertNote As PostItem
        Dim Items As Outlook.Items = Nothing
        Dim AcctPost As Object
        Dim Attachments As Outlook.Attachments
        Dim myFolder As Outlook.MAPIFolder = Nothing
        Dim response As Integer
        ' CreateSubKey opens the key, or creates it empty when missing, so every GetValue below
        ' returns Nothing and Convert.ToString turns that into an empty string rather than
        ' failing.
        Dim myReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim acctfolderID As String
        Dim storeid As String
        Dim desktopsearch As String
        Dim StoredEmailFolder As String
        Dim salesAlignment As String

        acctfolderID = Convert.ToString(myReg.GetValue("AccountProfileFolderID"))
        storeid = Convert.ToString(myReg.GetValue("SalesOutlookStoreID"))
        desktopsearch = Convert.ToString(myReg.GetValue("EnableDesktopSearch"))
        StoredEmailFolder = Convert.ToString(myReg.GetValue("SavedEmailFolder"))
        salesAlignment = Convert.ToString(myReg.GetValue("Alignment"))

        ' From here on any runtime error is skipped and execution continues on the next line; only
        ' the explicit Err checks around Display and Post report failures, so a missing folder or
        ' property silently leaves values unset.
        On Error Resume Next
        ns = olapp.Session
        ' The account root folder; "Account Contacts", "Notes", "Drop Downs" and the saved-email
        ' folder are all looked up by name beneath it.
        td = ns.GetFolderFromID(acctfolderID, storeid)

        Dim Prefix As String

        On Error Resume Next

        ' With no selected row there is nothing to file against, so the dialog just closes.
        If lstItem.SelectedRows.Count > 0 Then


        Else
            GoTo OnlyAdd
        End If

        Dim Restrict As String
        Dim SO1stCts As String
        Dim cn1 As String

        ' Search text means the grid holds search results whose cell 6 is an item entry ID, so the
        ' record is opened directly and the contact lookup is skipped.
        If Not SearchDropDown.Text = "" Then
            AcctPost = ns.GetItemFromID(lstItem.SelectedRows(0).Cells(6).Value.ToString)
            GoTo CreateNote

        End If

        ' Single quotes are doubled so the name can sit inside the quoted LIKE literal below; for
        ' example O'Neil becomes O''Neil.
        cn1 = lstItem.SelectedRows(0).Cells(0).Value.ToString.Replace("'", "''")

        ' A DASL filter that matches when any of three named properties in the same property set
        ' contains the name anywhere, because of the % wildcards on both sides.
        SO1stCts = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & cn1 & "%' OR " & _
              Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & cn1 & "%' OR " & _
              Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & cn1 & "%'"

        Dim olfolder1 As Outlook.Folder = td.Folders("Account Contacts")

        Dim obj1stCts As Outlook.Items
        obj1stCts = olfolder1.Items.Restrict(SO1stCts)

        Dim k As Integer = 0
        k = obj1stCts.Count

        ' On several matches the first item of the restricted collection is used.
        If k > 0 Then
            AcctPost = obj1stCts(1)
        Else
            ' Create Account/Contact
            Dim strAddress As String = oSafeCurMail.SenderEmailAddress
            Dim strFullName As String
            strFullName = oSafeCurMail.SenderName
            response = MsgBox("SalesOutlook Account/Contact " & strAddress & " NOT FOUND!" + Chr(13) + _
                              "Would you like to Create an Account/Contact", MsgBoxStyle.YesNo, "SalesOutlook")
            If response = MsgBoxResult.Yes Then


                strFullName = Mid(strAddress, 1, InStr(1, strAddress, "@") - 1)

                Dim Website As String
                Dim webname As String

                Website = Mid(strAddress, InStr(1, strAddress, "@") + 1, Len(strAddress))

                ' The company name is the domain cut before ".com", so "acme.com" gives "acme"; a
                ' domain such as "acme.org" is kept whole.
                If (InStr(1, Website, ".com") = 0) Then
                    webname = Website
                Else
                    webname = Mid(Website, 1, InStr(1, Website, ".com") - 1)
                End If

                Website = "www." & Mid(strAddress, InStr(1, strAddress, "@") + 1, Len(strAddress))
                Dim NewContactID As String
                NewContactID = GenerateID()

                Dim objContact As ContactItem
                ' The new contact is created with a custom message class so it carries the user
                ' properties set below; it is not saved until the account fields are filled.
                objContact = CType(td.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact"), ContactItem)

                Dim objMailitem As Outlook.MailItem
                objMailitem = CType(Globals.SalesOutlook_AddIn.Application.ActiveInspector.CurrentItem, Outlook.MailItem)
                ' The body of the message in the active inspector is split into CRLF-separated
                ' lines for the line-by-line regex scan.
                Dim Embody() As String = Split(objMailitem.Body, Chr(13) & Chr(10))

                ' Regex Pattern to match the phone
                Dim phonePattern = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"
                ' Regex Pattern  to match street number, street name and optional address line 2
                Dim addressPattern = "^ (?# beginning of line or sentence)(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)\s+(?<Street>.+?) (?# at least one space followed by any char at least once)\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"

                Dim line As String = ""
                ' IgnorePatternWhitespace makes the literal spaces and (?# ...) comments in the
                ' address pattern ignored, so only the \s tokens demand whitespace and the ^ and $
                ' anchors apply to each whole line.
                Dim regex_address As New System.Text.RegularExpressions.Regex(addressPattern, System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)
                Dim regex_phone As New System.Text.RegularExpressions.Regex(phonePattern, System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)

                ' Parse the string for a address or phone number
                For Each line In Embody

                    ' Each line is tested separately and a later match overwrites an earlier one,
                    ' so the last matching line in the body wins for both phone and address.
                    Dim matched_phone = regex_phone.Match(line)
                    Dim matched_address = regex_address.Match(line)

                    If matched_address.Success Then
                        objContact.BusinessAddress = matched_address.ToString
                    End If

                    If matched_phone.Success Then
                        objContact.BusinessTelephoneNumber = matched_phone.ToString
                    End If
                Next

                response = MsgBox("Would you like to Search For an Account? ", MsgBoxStyle.YesNo, "SalesOutlook")

                If response = MsgBoxResult.Yes Then

                    Dim FirmList

                    ' A late-bound COM list dialog, given the same store and folder IDs, lets the
                    ' user pick an account; its results come back as a two-dimensional array in
                    ' slist.
                    FirmList = CreateObject("ContactList.List")
                    FirmList.storeid = storeid
                    FirmList.folderid = acctfolderID
                    FirmList.searchany("Search Accounts", "Account List")


                    Dim matchContacts(1, 1)

                    If Not FirmList.DialogCancel Then
                        matchContacts = FirmList.slist
                        ' A blank first cell ends the method before the new contact is saved or
                        ' any note is created.
                        If matchContacts(0, 0) = "" Then
                            MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                            Exit Sub
                        End If
                        Dim ListAddr As Object

                        ' Column 7 of the first result row is used as the entry ID of the chosen
                        ' account post, opened in the same store as the account folder.
                        ListAddr = matchContacts(0, 7)
                        Dim AccountPost As Outlook.PostItem = CType(Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(CStr(ListAddr), td.StoreID), Outlook.PostItem)

                        objContact.UserProperties.Item("Account Name").Value = AccountPost.UserProperties.Item("Account Name").Value
                        objContact.UserProperties.Item("AccountID").Value = AccountPost.UserProperties.Item("AccountID").Value
                        objContact.UserProperties.Item("Contact Name").Value = AccountPost.UserProperties.Item("Contact Name").Value
                        objContact.UserProperties.Item("ContactID").Value = AccountPost.UserProperties.Item("ContactID").Value
                        objContact.UserProperties.Item("Inquiry Name").Value = AccountPost.Subject
                        objContact.UserProperties.Item("Inquiry ID").Value = AccountPost.UserProperties.Item("Inquiry ID").Value
                        objContact.UserProperties.Item("Account Manager").Value = AccountPost.UserProperties.Item("Account Manager").Value
                        objContact.UserProperties.Item("Team").Value = AccountPost.UserProperties.Item("Team").Value
                        objContact.UserProperties.Item("Alignment").Value = AccountPost.UserProperties.Item("Alignment").Value
                        objContact.CompanyName = AccountPost.UserProperties.Item("Account Name").Value


                        ' Account phone and address fill in only when the body scan found none, so
                        ' values taken from the email take precedence.
                        If objContact.BusinessTelephoneNumber = "" Then
                            objContact.BusinessTelephoneNumber = AccountPost.UserProperties.Item("AccountPhone").Value
                        End If

                        If objContact.BusinessAddress = "" Then
                            objContact.BusinessAddressStreet = AccountPost.UserProperties.Item("AccountAddress1").Value
                            objContact.BusinessAddressCity = AccountPost.UserProperties.Item("AccountCity").Value
                            objContact.BusinessAddressState = AccountPost.UserProperties.Item("AccountState").Value
                            objContact.BusinessAddressPostalCode = AccountPost.UserProperties.Item("Accountzip").Value
                            objContact.BusinessAddressCountry = AccountPost.UserProperties.Item("AccountCountry").Value
                        End If

                    End If


                End If

                ' The contact always gets its own new ContactID. Account Manager, Team,
                ' Alignment, Account Name and CompanyName come from the current user and the
                ' sender's domain only when no account was chosen (no AccountID copied above).
                objContact.UserProperties.Item("ContactID").Value = NewContactID
                If objContact.UserProperties.Item("AccountID").Value = "" Then
                    objContact.UserProperties.Item("Account Manager").Value = GetUserName()
                    objContact.UserProperties.Item("Team").Value = GetUserName()
                    objContact.UserProperties.Item("Alignment").Value = salesAlignment
                    objContact.UserProperties.Item("Account Name").Value = webname
                    objContact.CompanyName = webname
                End If
                objContact.WebPage = Website
                objContact.FullName = strFullName
                objContact.Subject = strFullName
                objContact.Email1Address = strAddress
                objContact.Save()
                objContact.Display()

                ' The note for a newly created contact always goes to "Notes", not to the
                ' saved-email folder used by CreateNote.
                myFolder = td.Folders("Notes")
                Dim NewPostItem As PostItem
                NewPostItem = CType(myFolder.Items.Add("IPM.Post.Note"), PostItem)

                NewPostItem.UserProperties.Item("AccountID").Value = objContact.UserProperties.Item("AccountID").Value
                NewPostItem.UserProperties.Item("ContactID").Value = objContact.UserProperties.Item("ContactID").Value
                NewPostItem.UserProperties.Item("Account Manager").Value = objContact.UserProperties.Item("Account Manager").Value
                NewPostItem.UserProperties.Item("Team").Value = objContact.UserProperties.Item("Team").Value
                NewPostItem.UserProperties.Item("Alignment").Value = objContact.UserProperties.Item("Alignment").Value
                NewPostItem.UserProperties.Item("Account Name").Value = objContact.CompanyName
                NewPostItem.UserProperties.Item("Contact Name").Value = objContact.FullName
                ' NoteID stores the message's entry ID, the value the duplicate check in
                ' CreateNote searches for.
                NewPostItem.UserProperties.Item("NoteID").Value = oSafeCurMail.EntryID
                NewPostItem.UserProperties.Item("Type").Value = "Email (Received)"
                NewPostItem.Subject = oSafeCurMail.Subject
                NewPostItem.UserProperties.Item("Original Sender").Value = oSafeCurMail.SenderName
                NewPostItem.UserProperties.Item("Original Sent Time").Value = oSafeCurMail.SentOn
                NewPostItem.UserProperties.Item("Activity Date").Value = oSafeCurMail.SentOn
                NewPostItem.Body = vbCrLf & vbCrLf & oSafeCurMail.Body
                Attachments = NewPostItem.Attachments
                ' Attaching by value embeds a copy of the whole message in the note.
                Attachments.Add(oSafeCurMail, , OlAttachmentType.olByValue)

                objContact.UserProperties.Item("Last Activity Date").Value = Now()
                objContact.UserProperties.Item("Last Activity Type").Value = "Email- Received"
                objContact.Save()

                ' Errors swallowed earlier would still be in Err, so it is cleared first and the
                ' check then reflects only Display.
                Err.Clear()
                NewPostItem.Display()
                If Err.Number <> 0 Then
                    MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")
                End If


                Me.Hide()
            End If
            ' The new-contact path, whether answered Yes or No, never reaches CreateNote, so no
            ' second note is made.
            GoTo OnlyAdd
        End If

CreateNote:

        ' On this path the folder name is reread from the registry; an empty value falls back to
        ' "Email".
        StoredEmailFolder = Convert.ToString(myReg.GetValue("SavedEmailFolder"))

        Prefix = StoredEmailFolder
        If Prefix = "" Then
            Prefix = "Email"
        End If

        myFolder = td.Folders(Prefix)

        ' If the named folder is missing, the lookup error is skipped and myFolder stays Nothing,
        ' so "Notes" is used instead.
        If TypeName(myFolder) = "Nothing" Then
            myFolder = td.Folders("Notes")
        End If


        ' An unsaved message has no entry ID, so it is saved first to obtain the ID used for the
        ' duplicate check and stored in NoteID.
        If TypeName(oSafeCurMail.EntryID) = "Nothing" Then
            oSafeCurMail.Save()
        End If
        Dim strSearchEntryID As String
        strSearchEntryID = oSafeCurMail.EntryID

        ' Finds notes in the target folder whose NoteID named property equals this message's entry
        ' ID, meaning it was filed there before.
        Restrict = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID"" = '" & strSearchEntryID & "'"

        Items = myFolder.Items.Restrict(Restrict)
        If TypeName(Items) <> "Nothing" Then
            If Items.Count > 0 Then
                ' The warning names the contact of the first earlier note; answering No closes the
                ' dialog without filing.
                response = MsgBox("This email was already saved for " & Items.Item(1).UserProperties("Contact Name").value & Chr(13) & "Would you like to Create it anyway?", MsgBoxStyle.YesNo, "SalesOutlook")
                If response = MsgBoxResult.Yes Then
                Else
                    Me.Hide()
                    GoTo OnlyAdd
                End If
            End If
        End If

        Dim strEmailType As String

        Dim DropDownsFolder As MAPIFolder
        Dim DropDownItem As PostItem

        DropDownsFolder = td.Folders("Drop Downs")
        ' A configuration item in "Drop Downs" whose "Other" property names which property of the
        ' record holds the email type, and whose subject is the prefix text.
        DropDownItem = DropDownsFolder.Items.Find("[RecordType]='Opportunity Email'")

        If TypeName(DropDownItem) <> "Nothing" Then
            strEmailType = AcctPost.UserProperties(DropDownItem.UserProperties("Other").Value).Value
            If strEmailType <> "" Then
                ' The message subject gains the prefix and type; with prefix "Opp: ", type "Bid"
                ' and subject "Hello" it becomes "Opp: Bid - Hello", and the message is saved.
                oSafeCurMail.Subject = DropDownItem.Subject & strEmailType & " - " & oSafeCurMail.Subject
                oSafeCurMail.Save()
            End If
            DropDownItem = Nothing
        End If

        ' The note is created in the folder chosen above and receives the record's link IDs so it
        ' can be found from that account, contact or opportunity.
        InsertNote = CType(myFolder.Items.Add("IPM.Post.Note"), PostItem)
        InsertNote.UserProperties("AccountID").Value = AcctPost.UserProperties("AccountID").value
        InsertNote.UserProperties("ContactID").Value = AcctPost.UserProperties("ContactID").value
        InsertNote.UserProperties("OppID").Value = AcctPost.UserProperties("OppID").value
        InsertNote.UserProperties("Inquiry ID").Value = AcctPost.UserProperties("Inquiry ID").value
        InsertNote.UserProperties("Account Manager").Value = AcctPost.UserProperties("Account Manager").value
        InsertNote.UserProperties("Team").Value = AcctPost.UserProperties("Team").value
        InsertNote.UserProperties("Alignment").Value = AcctPost.UserProperties("Alignment").value
        InsertNote.UserProperties("NoteID").Value = AcctPost.UserProperties("NoteID").value
        InsertNote.UserProperties("ApptID").Value = AcctPost.UserProperties("ApptID").value
        InsertNote.UserProperties("TaskID").Value = AcctPost.UserProperties("TaskID").value
        InsertNote.UserProperties("Opportunity Name").Value = AcctPost.UserProperties("Opportunity Name").value
        InsertNote.UserProperties("Activity Date").Value = Now()


        Dim UserName As String
        UserName = Convert.ToString(myReg.GetValue("UserName"))
        ' An unsent message carries Outlook's far-future "none" date, so a sent year past 2040 is
        ' treated as unsent: the note uses the current time and the registry user name as sender.
        If DateAndTime.Year(oSafeCurMail.SentOn) > 2040 Then
            InsertNote.UserProperties.Item("Activity Date").Value = Now()
            InsertNote.UserProperties.Item("Original Sender").Value = UserName
            InsertNote.UserProperties.Item("Original Sent Time").Value = Now()
        Else
            InsertNote.UserProperties.Item("Activity Date").Value = oSafeCurMail.SentOn
            InsertNote.UserProperties.Item("Original Sender").Value = oSafeCurMail.SenderName
            InsertNote.UserProperties.Item("Original Sent Time").Value = oSafeCurMail.SentOn
        End If

        ' Set after the copy from the record, so the note's NoteID is always this message's entry
        ' ID, which the duplicate check relies on.
        InsertNote.UserProperties.Item("NoteID").Value = oSafeCurMail.EntryID

        ' Names come from the record's type: contacts use their own CompanyName and FullName
        ' fields, posts use user properties whose names vary by message class.
        If TypeName(AcctPost) = "ContactItem" Then
            InsertNote.UserProperties.Item("Account Name").Value = AcctPost.CompanyName
            InsertNote.UserProperties.Item("Contact Name").Value = AcctPost.FullName
        Else
            Select Case (AcctPost.MessageClass)
                Case "IPM.Post.CustomerService"
                    InsertNote.UserProperties.Item("Account Name").Value = AcctPost.UserProperties.Item("Account Name").Value
                    InsertNote.UserProperties.Item("Contact Name").Value = AcctPost.UserProperties.Item("Contact Name").Value

                Case "IPM.Post.Opportunity"
                    InsertNote.UserProperties.Item("Account Name").Value = AcctPost.UserProperties.Item("Account Name").Value
                    InsertNote.UserProperties.Item("Opportunity Name").Value = AcctPost.UserProperties.Item("Name").Value
                    InsertNote.UserProperties.Item("Contact Name").Value = AcctPost.UserProperties.Item("Contact1").Value

                ' This class sets only the account name; Contact Name is left as it is on the new
                ' note.
                Case "IPM.Post.SalesOutlook_2000"
                    InsertNote.UserProperties.Item("Account Name").Value = AcctPost.UserProperties.Item("Account Name").Value

                Case Else
                    InsertNote.UserProperties.Item("Account Name").Value = AcctPost.UserProperties.Item("Account Name").Value
                    InsertNote.UserProperties.Item("Contact Name").Value = AcctPost.UserProperties.Item("Contact Name").Value
            End Select
        End If

        ' Type and subject come from the dialog controls, so the user's edits, not the original
        ' message subject, become the note subject.
        InsertNote.UserProperties("Type").Value = cbEmailType.Text
        InsertNote.Subject = txtSubject.Text
        InsertNote.HTMLBody = vbCrLf & vbCrLf & oSafeCurMail.HTMLBody
        Attachments = InsertNote.Attachments
        Attachments.Add(oSafeCurMail, , OlAttachmentType.olByValue)

        ' Post saves the note into its folder; Err is cleared first so only a failure of Post
        ' shows the message, which then skips the flagging below.
        Err.Clear()
        InsertNote.Post()
        If Err.Number <> 0 Then
            MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")
            GoTo OnlyAdd
        End If

        ' Only a sent message is marked: an unflagged one is flagged complete, and
        ' BillingInformation records that it was filed.
        If oSafeCurMail.Sent = True Then
            If oSafeCurMail.FlagStatus = OlFlagStatus.olNoFlag Then
                oSafeCurMail.FlagStatus = OlFlagStatus.olFlagComplete
            End If
            oSafeCurMail.BillingInformation = "SO Auto Filed"
            oSafeCurMail.Save()
        End If

        MsgBox("Note created.", MsgBoxStyle.OkOnly, "SalesOutlook")

OnlyAdd:

        ' Shared exit for every path, including cancel, duplicate refusal and post failure.
        Me.Hide()

        ' Dropping the reference before Close and Dispose leaves no message held once the dialog
        ' is gone.
        oSafeCurMail = Nothing
        Me.Close()
        MyBase.Dispose()

    End Sub

End Class
