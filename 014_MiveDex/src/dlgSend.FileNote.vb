' Files the mail message held by the dialog (oSafeCurMail) as a note item under a sales record, in
' Outlook folders found through registry settings. The selected grid row supplies either the entry
' ID of a parent record or an e-mail address, which is looked up among account contacts. An
' unknown address can create a new contact, filled in from the message, plus a received-mail note,
' and then the dialog closes. For a known parent, the note copies the parent's IDs and names, and
' the message is either saved as an .eml file under a per-account subfolder of a configured path
' or attached to the note. Every exit except the blank-name case passes through CLOSE_DIALOG,
' which closes the registry key and the form.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports MetroFramework
Imports MadMilkman.Ini
Imports System.Text.RegularExpressions
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class dlgSend
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Handles the dialog's Select button. It reads its settings from the registry and its target
    ''' from the first selected row of lstItem. It writes one note item per run and closes the form
    ''' on every path. With no row selected it files nothing and goes straight to CLOSE_DIALOG.
    ''' </summary>
    Private Sub SelectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectButton.Click

        ' With Resume Next, any failing statement is skipped and execution moves on. Err.Number is
        ' tested only right after the two note Save calls, so any other failure shows up only as a
        ' missing value or item.
        On Error Resume Next
        Dim rdoSession As Redemption.RDOSession
        Dim RDOMail As Redemption.RDOMail
        Dim SafeMailItem As Object
        Dim SearchID As String
        Dim InqList As Outlook.Items
        Dim Response As Integer
        Dim user_key As RegistryKey
        Dim FolderName As String
        Dim FinalFolderName As String
        Dim Subject As String
        Dim OneDrivePath As String = ""
        Dim AcntSubFolder As String = ""
        Dim FileCount As Double = 0

        Dim oApp As Outlook.Application
        oApp = Globals.SalesOutlook_AddIn.Application

        ' CreateSubKey opens the key if it exists and creates it otherwise. A value that is absent
        ' comes back as Nothing, and Convert.ToString turns Nothing into an empty string, so every
        ' setting read here is a string.
        user_key = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim SOFolder As String = Convert.ToString(user_key.GetValue("AccountProfileFolderID"))
        Dim SOStore As String = Convert.ToString(user_key.GetValue("SalesOutlookStoreID"))
        Dim SearchDeskTop As String = Convert.ToString(user_key.GetValue("EnableDesktopSearch"))
        Dim SavedEmailFolder As String = Convert.ToString(user_key.GetValue("SavedEmailFolder"))
        Dim Alignment As String = Convert.ToString(user_key.GetValue("Alignment"))
        Dim Username As String = Convert.ToString(user_key.GetValue("UserName"))

        ' The folder and store IDs from the registry locate the root SalesOutlook folder. The
        ' subfolders "Account Contacts", "Notes", "Drop Downs" and the saved-email folder are all
        ' reached by name beneath it.
        Dim SOFileFolder As Outlook.Folder = oApp.Session.GetFolderFromID(SOFolder, SOStore)
        Dim InsertNote As Outlook.PostItem = Nothing
        Dim ListItems As Outlook.Items = Nothing
        Dim parentItem As Object

        Dim oSAttachments As Outlook.Attachments
        Dim SearchFilter As String
        Dim oFolder As Outlook.MAPIFolder
        ' Starting oFolder at Nothing matters further down. A failed Folders lookup is skipped
        ' under Resume Next and leaves it Nothing, which is what the TypeName test detects.
        oFolder = Nothing


        'if one is set up open a RDO connection to attach 
        'Set up Redemption 
        On Error Resume Next
        ' A Redemption session is needed only to save .eml files into the synced folder. With no
        ' path configured, rdoSession stays Nothing.
        If Globals.SalesOutlook_AddIn.OneDrivePath <> "" Then
            rdoSession = CreateObject("SalesOutlookOMG.RDOSession")
            rdoSession.Logon()
        End If


        ' Cell 0 holds either an address or another value, and cell 6 holds an entry ID.
        If lstItem.SelectedRows.Count > 0 Then

            ' A row whose first cell has no "@", or any row when SearchClicked is set, is treated
            ' as an existing record and opened by the entry ID in column 6. Otherwise column 0 is
            ' taken as an e-mail address to match against contacts.
            If InStr(lstItem.SelectedRows(0).Cells(0).Value.ToString, "@") = 0 Or SearchClicked = True Then
                parentItem = oApp.Session.GetItemFromID(lstItem.SelectedRows(0).Cells(6).Value.ToString)
            Else
                'Check to see if an Inquiry record has been created.
                SearchID = lstItem.SelectedRows(0).Cells(0).Value.ToString
                Dim SafeSearchID As String = Replace(SearchID, "'", "''")
                ' Each of the three properties is matched with Like '%...%'. The address therefore
                ' only has to appear somewhere inside one of them, and a contact matches if any of
                ' the three contains it.
                SearchFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & SafeSearchID & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & SafeSearchID & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & SafeSearchID & "%'"
                InqList = SOFileFolder.Folders("Account Contacts").Items.Restrict(SearchFilter)
                Dim ResultCnt As Integer = 0

                'Don't add a new record if Cancel is pressed, if the record is not found add a new record.
                ResultCnt = InqList.Count
                ' Outlook item collections are 1-based, so InqList(1) is the first match. When
                ' several contacts contain the address, only the first becomes the parent.
                If ResultCnt > 0 Then
                    parentItem = InqList(1)
                Else
                    Dim FromEmail As String = oSafeCurMail.SenderEmailAddress
                    Dim FromName As String = oSafeCurMail.SenderName
                    Response = MsgBox("SalesOutlook Account/Contact " & SearchID & " NOT FOUND!" & Chr(13) & "Would you like to Create an Account/Contact", vbYesNo, "SalesOutlook")
                    ' Answering No skips creation and continues to the filing code below.
                    If Response = vbYes Then
                        'Add a new contact
                        Dim tCompany As String
                        Dim InqContactItem As Outlook.ContactItem
                        FromName = oSafeCurMail.SenderName
                        Dim AccountDomain As String = Mid(SearchID, InStr(1, SearchID, "@") + 1, Len(SearchID))
                        Dim FullDomain As String

                        ' With ".com" present, the company is the text before it: acme.com gives
                        ' acme. A domain without ".com", such as acme.co.uk, is used whole as the
                        ' company name.
                        If InStr(1, AccountDomain, ".com") = 0 Then
                            tCompany = AccountDomain
                        Else
                            tCompany = Mid(AccountDomain, 1, InStr(1, AccountDomain, ".com") - 1)
                        End If

                        FullDomain = "www." & Mid(SearchID, InStr(1, SearchID, "@") + 1, Len(SearchID))
                        ' The generated ID is the new contact's ContactID unless a picked account
                        ' supplies one.
                        Dim NewContactID As String = Mapping.GenerateID()
                        ' Adding with the custom message class creates the contact on the
                        ' account-contact form, so it carries the user properties set below.
                        InqContactItem = SOFileFolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")
                        InqContactItem.UserProperties("ContactID").Value = NewContactID
                        ' The body scanned for address and phone is taken from the item in the
                        ' active inspector, not from oSafeCurMail.
                        Dim InqCurItem As Outlook.MailItem = Globals.SalesOutlook_AddIn.Application.ActiveInspector.CurrentItem
                        Dim InqBodyLines() As String = Split(InqCurItem.Body, vbCrLf)
                        Dim sBodyLine As String
                        ' IgnorePatternWhitespace makes the literal spaces in both patterns
                        ' insignificant and turns each (?# ...) group into a comment. A line such
                        ' as "123 Main Street Ste 4" matches as number, street and optional suite.
                        Dim AddressPattern As String = "^ (?# beginning of line or sentence)(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)\s+(?<Street>.+?) (?# at least one space followed by any char at least once)\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"
                        Dim PhonePattern As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"
                        Dim strSearch As String = ""

                        Dim rx As New Regex(AddressPattern, RegexOptions.IgnorePatternWhitespace), rx2 As New Regex(PhonePattern, RegexOptions.IgnorePatternWhitespace)
                        Dim NewNote As Outlook.PostItem


                        ' Every body line is tested against both patterns, and each match
                        ' overwrites the previous one. The last matching line in the body
                        ' therefore supplies the address and the phone.
                        For Each sBodyLine In InqBodyLines
                            strSearch = sBodyLine
                            Dim m As Match = rx.Match(strSearch)
                            Dim m2 As Match = rx2.Match(strSearch)
                            If m.Success Then
                                InqContactItem.BusinessAddress = m.ToString
                            End If
                            If m2.Success Then
                                InqContactItem.BusinessTelephoneNumber = m2.ToString
                            End If
                        Next

                        ' Answering No here sets none of the account fields. The contact then
                        ' keeps the generated ContactID and gets only the domain-derived company
                        ' and the sender's details below.
                        Response = MsgBox("Would you like to Search For an Account? ", vbYesNo, "SalesOutlook")
                        If Response = vbYes Then
                            Dim ContactList As Object = CreateObject("ContactList.List")
                            ContactList.storeid = SOStore
                            ContactList.folderid = SOFolder
                            ' The form is hidden while the COM account picker is shown. The picker
                            ' returns its choice in the two-dimensional array slist.
                            Me.Hide()
                            ContactList.searchany("Search Accounts", "Account List")
                            Dim SList(1, 1) As Object
                            If Not ContactList.DialogCancel Then
                                SList = ContactList.slist
                                ' A pick with a blank first cell ends the handler at once. It
                                ' closes the registry key but bypasses CLOSE_DIALOG, so the form
                                ' is hidden but not closed, and the contact already added is not
                                ' saved here.
                                If SList(0, 0) = "" Then
                                    MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
                                    user_key.Close()
                                    Exit Sub
                                End If
                                ' Column 7 of the picked row holds the account item's entry ID. It
                                ' is opened in the SalesOutlook store.
                                Dim AccountEntryID As Object = SList(0, 7)
                                Dim AccountItem As Outlook.PostItem = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(AccountEntryID, SOFileFolder.StoreID)
                                InqContactItem.UserProperties("Account Name").Value = AccountItem.UserProperties("Account Name").Value
                                InqContactItem.UserProperties("AccountID").Value = AccountItem.UserProperties("AccountID").Value
                                InqContactItem.UserProperties("Contact Name").Value = AccountItem.UserProperties("Contact Name").Value
                                InqContactItem.UserProperties("ContactID").Value = AccountItem.UserProperties("ContactID").Value
                                InqContactItem.UserProperties("Inquiry Name").Value = AccountItem.Subject
                                InqContactItem.UserProperties("Inquiry ID").Value = AccountItem.UserProperties("Inquiry ID").Value
                                InqContactItem.UserProperties("Account Manager").Value = AccountItem.UserProperties("Account Manager").Value
                                InqContactItem.UserProperties("Team").Value = AccountItem.UserProperties("Team").Value
                                InqContactItem.UserProperties("Alignment").Value = AccountItem.UserProperties("Alignment").Value
                                InqContactItem.UserProperties("NSAccountID").Value = AccountItem.UserProperties("NSAccountID").Value
                                InqContactItem.UserProperties("NSContactID").Value = AccountItem.UserProperties("NSContactID").Value
                                ' Setting tCompany to the account name makes the later assignments
                                ' of Account Name and CompanyName repeat the picked value instead
                                ' of the domain-derived one.
                                tCompany = AccountItem.UserProperties("Account Name").Value
                                InqContactItem.CompanyName = AccountItem.UserProperties("Account Name").Value
                                ' Phone and address found in the message body take priority. The
                                ' account's values fill only fields the regex pass left empty.
                                If InqContactItem.BusinessTelephoneNumber = "" Then
                                    InqContactItem.BusinessTelephoneNumber = AccountItem.UserProperties("AccountPhone").Value
                                End If
                                If InqContactItem.BusinessAddress = "" Then
                                    InqContactItem.BusinessAddressStreet = AccountItem.UserProperties("AccountAddress1").Value
                                    InqContactItem.BusinessAddressCity = AccountItem.UserProperties("AccountCity").Value
                                    InqContactItem.BusinessAddressState = AccountItem.UserProperties("AccountState").Value
                                    InqContactItem.BusinessAddressPostalCode = AccountItem.UserProperties("Accountzip").Value
                                    InqContactItem.BusinessAddressCountry = AccountItem.UserProperties("AccountCountry").Value
                                End If
                            Else
                                ' A cancelled picker keeps the generated ContactID and assigns the
                                ' current user as manager and team. Alignment comes from the
                                ' registry value.
                                InqContactItem.UserProperties("ContactID").Value = NewContactID
                                InqContactItem.UserProperties("Account Manager").Value = Mapping.GetUserName()
                                InqContactItem.UserProperties("Team").Value = Mapping.GetUserName()
                                InqContactItem.UserProperties("Alignment").Value = Alignment
                            End If
                        End If
                        ' These assignments run whether the user chose an account, cancelled the
                        ' picker or declined to search. FullName and Subject come from the
                        ' sender's display name, and Email1Address is the address that was
                        ' searched.
                        InqContactItem.UserProperties("Account Name").Value = tCompany
                        InqContactItem.CompanyName = tCompany
                        InqContactItem.WebPage = FullDomain
                        InqContactItem.FullName = FromName
                        InqContactItem.Subject = FromName
                        InqContactItem.Email1Address = SearchID
                        ' The contact is shown to the user. The note below reads its values from
                        ' the in-memory item.
                        InqContactItem.Display()
                        oFolder = SOFileFolder.Folders("Notes")
                        ' A new-contact note always goes to the Notes folder, whatever
                        ' SavedEmailFolder names.
                        NewNote = oFolder.Items.Add("IPM.Post.Note")
                        NewNote.UserProperties("AccountID").Value = InqContactItem.UserProperties("AccountID").Value
                        NewNote.UserProperties("ContactID").Value = InqContactItem.UserProperties("ContactID").Value
                        NewNote.UserProperties("Account Manager").Value = InqContactItem.UserProperties("Account Manager").Value
                        NewNote.UserProperties("Team").Value = InqContactItem.UserProperties("Team").Value
                        NewNote.UserProperties("Alignment").Value = InqContactItem.UserProperties("Alignment").Value
                        NewNote.UserProperties("NSAccountID").Value = InqContactItem.UserProperties("NSAccountID").Value
                        NewNote.UserProperties("NSContactID").Value = InqContactItem.UserProperties("NSContactID").Value
                        NewNote.UserProperties("Account Name").Value = InqContactItem.CompanyName
                        NewNote.UserProperties("Contact Name").Value = InqContactItem.FullName
                        ' Storing the message's EntryID as NoteID links the note to the mail. The
                        ' filing path uses the same property to detect mail that has already been
                        ' filed.
                        NewNote.UserProperties("NoteID").Value = oSafeCurMail.EntryID
                        NewNote.UserProperties("Type").Value = "Email (Received)"
                        NewNote.Subject = oSafeCurMail.Subject
                        NewNote.UserProperties("Original Sender").Value = oSafeCurMail.SenderName
                        NewNote.UserProperties("Original Sent Time").Value = oSafeCurMail.SentOn
                        NewNote.UserProperties("Activity Date").Value = oSafeCurMail.SentOn
                        user_key.Close()
                        user_key = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                        ' This reads the registry value OneDrivePath. That value is separate from
                        ' the add-in's OneDrivePath, which decided whether rdoSession was opened.
                        OneDrivePath = user_key.GetValue("OneDrivePath", "")
                        If OneDrivePath <> "" Then
                            ' The subfolder is named after the account, falling back to the
                            ' contact's name when the account name is blank.
                            AcntSubFolder = Trim(NewNote.UserProperties("Account Name").Value)
                            If AcntSubFolder = "" Then
                                AcntSubFolder = Trim(NewNote.UserProperties("Contact Name").Value)
                            End If
                            ' Each character in the list is replaced by a space so the name can be
                            ' used as a folder name. For example, "A/B: Corp" becomes "A B  Corp"
                            ' before trimming. Periods are kept here but removed from file names.
                            AcntSubFolder = Replace(AcntSubFolder, "'", " ")
                            AcntSubFolder = Replace(AcntSubFolder, ":", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "\", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "/", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "'", " ")
                            AcntSubFolder = Replace(AcntSubFolder, ",", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "  ", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "?", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "&", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "*", " ")
                            AcntSubFolder = Replace(AcntSubFolder, vbCrLf, " ")
                            AcntSubFolder = Replace(AcntSubFolder, vbTab, " ")
                            AcntSubFolder = Replace(AcntSubFolder, "#", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "!", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "+", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "|", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "=", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "$", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "@", " ")
                            AcntSubFolder = Replace(AcntSubFolder, ">", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "<", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "`", " ")
                            AcntSubFolder = Replace(AcntSubFolder, """", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "%", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "~", " ")
                            AcntSubFolder = Replace(AcntSubFolder, "(", " ")
                            AcntSubFolder = Replace(AcntSubFolder, ")", " ")
                            AcntSubFolder = Trim(AcntSubFolder)
                            ' Wrapping the name in backslashes lets it be appended directly to the
                            ' base path. Stored on the note, it also serves as a path relative to
                            ' that base.
                            AcntSubFolder = "\" & AcntSubFolder & "\"
                            If OneDrivePath <> "" Then
                                OneDrivePath &= AcntSubFolder
                            End If
                            If Not Directory.Exists(OneDrivePath) Then
                                Directory.CreateDirectory(OneDrivePath)
                            End If
                            FileCount = Directory.GetFiles(OneDrivePath, "*.eml").Count()
                            ' ReceivedTime is converted with the current culture's date format.
                            ' Its ":" and "/" characters are among those replaced below.
                            Dim NoteFileName As String = Trim(NewNote.UserProperties("Account Name").Value) & "-Received--" & oSafeCurMail.Subject & "-" & Username & "-" & oSafeCurMail.ReceivedTime
                            NoteFileName = Replace(NoteFileName, ":", " ")
                            NoteFileName = Replace(NoteFileName, "\", " ")
                            NoteFileName = Replace(NoteFileName, "/", " ")
                            NoteFileName = Replace(NoteFileName, "'", " ")
                            NoteFileName = Replace(NoteFileName, ",", " ")
                            ' Replacing periods leaves the ".eml" added at save time as the only
                            ' dot in the file name.
                            NoteFileName = Replace(NoteFileName, ".", " ")
                            NoteFileName = Replace(NoteFileName, "  ", " ")
                            NoteFileName = Replace(NoteFileName, "?", " ")
                            NoteFileName = Replace(NoteFileName, "&", " ")
                            NoteFileName = Replace(NoteFileName, "*", " ")
                            NoteFileName = Replace(NoteFileName, vbCrLf, " ")
                            NoteFileName = Replace(NoteFileName, vbTab, " ")
                            NoteFileName = Replace(NoteFileName, "#", " ")
                            NoteFileName = Replace(NoteFileName, "!", " ")
                            NoteFileName = Replace(NoteFileName, "+", " ")
                            NoteFileName = Replace(NoteFileName, "|", " ")
                            NoteFileName = Replace(NoteFileName, "=", " ")
                            NoteFileName = Replace(NoteFileName, "$", " ")
                            NoteFileName = Replace(NoteFileName, "@", " ")
                            NoteFileName = Replace(NoteFileName, "`", " ")
                            NoteFileName = Replace(NoteFileName, """", " ")
                            NoteFileName = Replace(NoteFileName, "~", " ")
                            NoteFileName = Replace(NoteFileName, "%", " ")
                            NoteFileName = Replace(NoteFileName, ">", " ")
                            NoteFileName = Replace(NoteFileName, "<", " ")
                            ' At 250 characters or more, the file name alone is shortened so that
                            ' path plus name totals exactly 250 before ".eml" is added. For
                            ' example, a 100-character path and a 180-character name give TrimLen
                            ' 30, which cuts the name to 150.
                            If Not (Len(OneDrivePath & NoteFileName) < 250) Then
                                Dim TrimLen As Short = Len(OneDrivePath & NoteFileName) - 250
                                NoteFileName = Mid(NoteFileName, 1, Len(NoteFileName) - TrimLen)
                            End If
                            RDOMail = rdoSession.GetRDOObjectFromOutlookObject(oSafeCurMail)
                            SafeMailItem = CreateObject("SalesOutlookOMG.SafeMailItem")
                            SafeMailItem.Item = oSafeCurMail
                            ' The RFC 822 (MIME) save format matches the .eml extension.
                            RDOMail.SaveAs(OneDrivePath & NoteFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                            ' The note records the relative location, subfolder plus file name,
                            ' rather than the full local path.
                            NewNote.UserProperties("OneDriveAttachment").Value = AcntSubFolder & NoteFileName & ".eml"
                            ' The note gets the message size and a copy of its body instead of an
                            ' attachment.
                            If SafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                                NewNote.HTMLBody = "File Size " & SafeMailItem.Size & "<BR>" & SafeMailItem.HTMLBody
                            Else
                                NewNote.Body = "File Size " & SafeMailItem.Size & vbCrLf & vbCrLf & SafeMailItem.Body
                            End If
                            SafeMailItem = Nothing
                        Else
                            ' With no synced folder, the message itself is embedded in the note.
                            oSAttachments = NewNote.Attachments
                            oSAttachments.Add(oSafeCurMail, , Outlook.OlAttachmentType.olByValue)
                        End If
                        ' The contact's last-activity fields mark this received mail as its newest
                        ' activity.
                        InqContactItem.UserProperties("Last Activity Date").Value = Now
                        InqContactItem.UserProperties("Last Activity Type").Value = "Email- Received"
                        ' Clearing Err first means a nonzero Err.Number afterwards can only come
                        ' from NewNote.Save.
                        Err.Clear()
                        NewNote.Save()
                        If Err.Number <> 0 Then
                            MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")
                        End If
                        Me.Hide()
                        ' The new-contact path ends here, so the duplicate check and the
                        ' parent-based note below are skipped.
                        GoTo CLOSE_DIALOG
                    End If
                End If
            End If

            ' The target folder is the SavedEmailFolder setting, or "Email" if that is blank. The
            ' Notes folder is used when the named folder cannot be found.
            FolderName = Convert.ToString(user_key.GetValue("SavedEmailFolder"))
            FinalFolderName = FolderName
            If FinalFolderName = "" Then
                FinalFolderName = "Email"
            End If
            oFolder = SOFileFolder.Folders(FinalFolderName)
            If TypeName(oFolder) = "Nothing" Then
                oFolder = SOFileFolder.Folders("Notes")
            End If
            ' An item that has never been saved has no EntryID. Saving it first gives it one for
            ' the NoteID link and the duplicate search.
            If TypeName(oSafeCurMail.EntryID) = "Nothing" Then
                oSafeCurMail.Save()
            End If
            ' The search finds notes in the target folder whose NoteID equals this message's
            ' EntryID, with quotes doubled as in the address filter. Any hit means the mail was
            ' filed before.
            ListItems = oFolder.Items.Restrict("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID"" = '" & Replace(oSafeCurMail.EntryID, "'", "''") & "'")
            If TypeName(ListItems) <> "Nothing" Then
                If ListItems.Count > 0 Then
                    ' The prompt names the Opportunity Name of the first earlier note. Any answer
                    ' other than Yes closes the dialog without filing.
                    Response = MsgBox("This email was already saved for " & ListItems(1).UserProperties("Opportunity Name").value & Chr(13) & "Would you like to Create it anyway?", vbYesNo, "SalesOutlook")
                    If Response <> vbYes Then
                        Me.Hide()
                        GoTo CLOSE_DIALOG
                    End If
                End If
            End If

            Dim DropDownItem As Outlook.PostItem
            ' The Drop Downs record of type 'Opportunity Email' configures a subject prefix. Its
            ' "Other" property names which property of the parent to read, and its Subject is
            ' placed in front.
            DropDownItem = SOFileFolder.Folders("Drop Downs").Items.Find("[RecordType]='Opportunity Email'")
            If TypeName(DropDownItem) <> "Nothing" Then
                Subject = parentItem.UserProperties(DropDownItem.UserProperties("Other").Value).Value
                If Subject <> "" Then
                    ' The prefix is applied to the mail item itself, which is then saved. For
                    ' example, a drop-down subject "Opp: ", a parent value "Widget deal" and the
                    ' subject "Re: quote" give "Opp: Widget deal - Re: quote".
                    oSafeCurMail.Subject = DropDownItem.Subject & Subject & " - " & oSafeCurMail.Subject
                    oSafeCurMail.Save()
                End If
                DropDownItem = Nothing
            End If

            ' The note is created in the folder chosen above. Its linking IDs are copied one by
            ' one from the parent, so a property the parent lacks leaves that field unset.
            InsertNote = oFolder.Items.Add("IPM.Post.Note")
            InsertNote.UserProperties("AccountID").Value = parentItem.UserProperties("AccountID").value
            InsertNote.UserProperties("ContactID").Value = parentItem.UserProperties("ContactID").value
            InsertNote.UserProperties("OppID").Value = parentItem.UserProperties("OppID").value
            InsertNote.UserProperties("Inquiry ID").Value = parentItem.UserProperties("Inquiry ID").value
            InsertNote.UserProperties("Account Manager").Value = parentItem.UserProperties("Account Manager").value
            InsertNote.UserProperties("Team").Value = parentItem.UserProperties("Team").value
            InsertNote.UserProperties("Alignment").Value = parentItem.UserProperties("Alignment").value
            InsertNote.UserProperties("NoteID").Value = parentItem.UserProperties("NoteID").value
            InsertNote.UserProperties("ApptID").Value = parentItem.UserProperties("ApptID").value
            InsertNote.UserProperties("TaskID").Value = parentItem.UserProperties("TaskID").value
            InsertNote.UserProperties("Opportunity Name").Value = parentItem.UserProperties("Opportunity Name").value
            InsertNote.UserProperties("Activity Date").Value = Now
            InsertNote.UserProperties("NSAccountID").Value = parentItem.UserProperties("NSAccountID").value
            InsertNote.UserProperties("NSContactID").Value = parentItem.UserProperties("NSContactID").value
            ' Outlook reports an unsent item's SentOn as a far-future placeholder date. A year
            ' after 2040 is treated as unsent, and the note then uses the current time and the
            ' registry user name.
            If Year(oSafeCurMail.SentOn) > 2040 Then
                InsertNote.UserProperties("Activity Date").Value = Now
                InsertNote.UserProperties("Original Sender").Value = Username
                InsertNote.UserProperties("Original Sent Time").Value = Now
            Else
                InsertNote.UserProperties("Activity Date").Value = oSafeCurMail.SentOn
                InsertNote.UserProperties("Original Sender").Value = oSafeCurMail.SenderName
                InsertNote.UserProperties("Original Sent Time").Value = oSafeCurMail.SentOn
            End If
            ' This replaces the NoteID copied from the parent, so the note points at this message
            ' and is found by later duplicate checks.
            InsertNote.UserProperties("NoteID").Value = oSafeCurMail.EntryID
            ' Contact items keep their names in CompanyName and FullName. Other records keep them
            ' in user properties that depend on the message class; an opportunity supplies its own
            ' Name and its Contact1.
            If TypeName(parentItem) = "ContactItem" Then
                InsertNote.UserProperties("Account Name").Value = parentItem.CompanyName
                InsertNote.UserProperties("Contact Name").Value = parentItem.FullName
            Else
                Select Case parentItem.MessageClass
                    Case "IPM.Post.CustomerService"
                        InsertNote.UserProperties("Account Name").Value = parentItem.UserProperties("Account Name").value
                        InsertNote.UserProperties("Contact Name").Value = parentItem.UserProperties("Contact Name").value
                    Case "IPM.Post.Opportunity"
                        InsertNote.UserProperties("Account Name").Value = parentItem.UserProperties("Account Name").value
                        InsertNote.UserProperties("Opportunity Name").Value = parentItem.UserProperties("Name").value
                        InsertNote.UserProperties("Contact Name").Value = parentItem.UserProperties("Contact1").value
                    Case "IPM.Post.SalesOutlook_2000"
                        InsertNote.UserProperties("Account Name").Value = parentItem.UserProperties("Account Name").value
                    Case Else
                        InsertNote.UserProperties("Account Name").Value = parentItem.UserProperties("Account Name").value
                        InsertNote.UserProperties("Contact Name").Value = parentItem.UserProperties("Contact Name").value
                End Select
            End If
            ' Type and Subject come from the dialog's controls rather than from the mail. The note
            ' body is the mail's HTML body after two line breaks.
            InsertNote.UserProperties("Type").Value = cbEmailType.Text
            InsertNote.Subject = txtSubject.Text
            InsertNote.HTMLBody = vbCrLf & vbCrLf & oSafeCurMail.HTMLBody
            user_key.Close()
            ' The key is reopened before the path is read, and it stays open until CLOSE_DIALOG
            ' closes it.
            user_key = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            OneDrivePath = user_key.GetValue("OneDrivePath", "")
            If OneDrivePath <> "" Then
                ' The subfolder name is cleaned in the same way as on the new-contact path.
                AcntSubFolder = Trim(InsertNote.UserProperties("Account Name").Value)
                If AcntSubFolder = "" Then
                    AcntSubFolder = Trim(InsertNote.UserProperties("Contact Name").Value)
                End If
                AcntSubFolder = Replace(AcntSubFolder, "'", " ")
                AcntSubFolder = Replace(AcntSubFolder, ":", " ")
                AcntSubFolder = Replace(AcntSubFolder, "\", " ")
                AcntSubFolder = Replace(AcntSubFolder, "/", " ")
                AcntSubFolder = Replace(AcntSubFolder, "'", " ")
                AcntSubFolder = Replace(AcntSubFolder, ",", " ")
                AcntSubFolder = Replace(AcntSubFolder, "  ", " ")
                AcntSubFolder = Replace(AcntSubFolder, "?", " ")
                AcntSubFolder = Replace(AcntSubFolder, "&", " ")
                AcntSubFolder = Replace(AcntSubFolder, "*", " ")
                AcntSubFolder = Replace(AcntSubFolder, vbCrLf, " ")
                AcntSubFolder = Replace(AcntSubFolder, vbTab, " ")
                AcntSubFolder = Replace(AcntSubFolder, "#", " ")
                AcntSubFolder = Replace(AcntSubFolder, "!", " ")
                AcntSubFolder = Replace(AcntSubFolder, "+", " ")
                AcntSubFolder = Replace(AcntSubFolder, "|", " ")
                AcntSubFolder = Replace(AcntSubFolder, "=", " ")
                AcntSubFolder = Replace(AcntSubFolder, "$", " ")
                AcntSubFolder = Replace(AcntSubFolder, "@", " ")
                AcntSubFolder = Replace(AcntSubFolder, ">", " ")
                AcntSubFolder = Replace(AcntSubFolder, "<", " ")
                AcntSubFolder = Replace(AcntSubFolder, "`", " ")
                AcntSubFolder = Replace(AcntSubFolder, """", " ")
                AcntSubFolder = Replace(AcntSubFolder, "%", " ")
                AcntSubFolder = Replace(AcntSubFolder, "~", " ")
                AcntSubFolder = Replace(AcntSubFolder, "(", " ")
                AcntSubFolder = Replace(AcntSubFolder, ")", " ")
                AcntSubFolder = Trim(AcntSubFolder)
                AcntSubFolder = "\" & AcntSubFolder & "\"
                If OneDrivePath <> "" Then
                    OneDrivePath &= AcntSubFolder
                End If
                If Not Directory.Exists(OneDrivePath) Then
                    Directory.CreateDirectory(OneDrivePath)
                End If
                FileCount = Directory.GetFiles(OneDrivePath, "*.eml").Count()
                ' An account folder holding more than 49,990 .eml files has its path cleared. The
                ' mail is then attached to the note instead of saved.
                If FileCount > 49990 Then
                    OneDrivePath = ""
                End If
                ' This name adds the contact and sender, and its marker is "-Received-" with one
                ' dash. Cleaning then turns the timestamp's separators and the subject's
                ' punctuation into spaces.
                Dim FileName As String = Trim(InsertNote.UserProperties("Account Name").Value) & "-Received-" & InsertNote.UserProperties("Contact Name").Value & "-" & oSafeCurMail.Subject & "-" & oSafeCurMail.SenderName & "-" & oSafeCurMail.ReceivedTime
                FileName = Replace(FileName, ":", " ")
                FileName = Replace(FileName, "\", " ")
                FileName = Replace(FileName, "/", " ")
                FileName = Replace(FileName, "'", " ")
                FileName = Replace(FileName, ",", " ")
                FileName = Replace(FileName, ".", " ")
                FileName = Replace(FileName, "  ", " ")
                FileName = Replace(FileName, "?", " ")
                FileName = Replace(FileName, "&", " ")
                FileName = Replace(FileName, "*", " ")
                FileName = Replace(FileName, vbCrLf, " ")
                FileName = Replace(FileName, vbTab, " ")
                FileName = Replace(FileName, "#", " ")
                FileName = Replace(FileName, "!", " ")
                FileName = Replace(FileName, "+", " ")
                FileName = Replace(FileName, "|", " ")
                FileName = Replace(FileName, "=", " ")
                FileName = Replace(FileName, "$", " ")
                FileName = Replace(FileName, "@", " ")
                FileName = Replace(FileName, "`", " ")
                FileName = Replace(FileName, """", " ")
                FileName = Replace(FileName, "~", " ")
                FileName = Replace(FileName, "%", " ")
                FileName = Replace(FileName, ">", " ")
                FileName = Replace(FileName, "<", " ")
                ' Same cap as the new-contact path. If FileCount cleared OneDrivePath, the cap
                ' measures the file name alone.
                If Not (Len(OneDrivePath & FileName) < 250) Then
                    Dim CutLen As Short = Len(OneDrivePath & FileName) - 250
                    FileName = Mid(FileName, 1, Len(FileName) - CutLen)
                End If
                ' The Redemption wrapper of the mail performs the RFC 822 save. Clearing Err here
                ' does not affect the later check, which clears Err again before Save.
                RDOMail = rdoSession.GetRDOObjectFromOutlookObject(oSafeCurMail)
                Err.Clear()
                ' OneDrivePath is empty at this point only when the file-count limit cleared it.
                ' The mail is then embedded in the note as a copy instead.
                If OneDrivePath <> "" Then
                    RDOMail.SaveAs(OneDrivePath & FileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                    InsertNote.UserProperties("OneDriveAttachment").Value = AcntSubFolder & FileName & ".eml"
                Else
                    oSAttachments = InsertNote.Attachments
                    oSAttachments.Add(oSafeCurMail, , Outlook.OlAttachmentType.olByValue)
                End If
                SafeMailItem = Nothing
            Else
                ' With no path configured in the registry, the whole message is attached to the
                ' note by value.
                oSAttachments = InsertNote.Attachments
                oSAttachments.Add(oSafeCurMail, , Outlook.OlAttachmentType.olByValue)
            End If
            ' A failed note save shows the error and skips the flagging below, so the mail is not
            ' marked as filed.
            Err.Clear()
            InsertNote.Save()
            If Err.Number <> 0 Then
                MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")
                GoTo CLOSE_DIALOG
            End If
            ' Only messages whose Sent flag is set are marked. An unflagged one becomes
            ' flag-complete, and every one gets the filed markers in FlagRequest and
            ' BillingInformation before it is saved.
            If oSafeCurMail.Sent Then
                If oSafeCurMail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                    oSafeCurMail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                End If
                oSafeCurMail.FlagRequest = "SO User Filed"
                oSafeCurMail.BillingInformation = "SO Auto Filed"
                oSafeCurMail.Save()
            End If
        End If

' Every path except the blank-name exit arrives here. The form is hidden, the mail and session
' references are released, the registry key is closed, and the form is closed and disposed.
CLOSE_DIALOG:
        Me.Hide()
        oSafeCurMail = Nothing
        rdoSession = Nothing
        user_key.Close()
        Close()
        MyBase.Dispose()
    End Sub
End Class
