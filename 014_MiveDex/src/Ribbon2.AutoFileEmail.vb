' Files an incoming Outlook mail message as a note item in a folder tree found through IDs stored
' in the registry, creating the note with Redemption. The single method reads its settings from
' two registry keys, then skips messages with one billing tag, with non-normal sensitivity, or
' already linked to a note by NoteID. For non-SMTP senders it first requires a matching entry in
' Account Contacts. It then looks for an opportunity ID in the subject and, failing that, files
' the note under the sender's contact, copying account, contact and opportunity properties onto
' it. The message is embedded or its large attachment names are listed, the message is tagged as
' filed, and shared cleanup at OutOfHere releases the registry key, the Redemption session and the
' wait form.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Ribbon2

    ''' <summary>
    ''' Takes the received message to file; it is read for sender, subject, body, size and
    ''' attachments, and is itself changed and saved at the end (flag, FlagRequest,
    ''' BillingInformation). Settings are reread from the registry on every call, so a change to
    ''' them applies to the next message.
    ''' </summary>
    Sub AutomaticCreateNote(ByVal pMessage As MailItem)
        ' Most lookups here are COM calls that can fail; with Resume Next a failed assignment is
        ' skipped and its target stays Nothing, which the TypeName(...) = "Nothing" tests below
        ' use to choose fallbacks or to leave.
        On Error Resume Next

        ' Wait form shown while the sender is searched for; it is hidden, closed and disposed at
        ' OutOfHere.
        Dim myForm As New frmWait
        Dim sSearchCriteria As String = ""
        Dim strAddress As String
        Dim strFilterAddress As String
        Dim objItem As Object
        Dim objFolder As MAPIFolder
        Dim objItems As Outlook.Items
        Dim objMAPIFolder As MAPIFolder
        Dim objOpsMAPIFolder As MAPIFolder
        Dim objOpp As Outlook.Items
        Dim objContact As Outlook.ContactItem
        Dim objFwdMsg As PostItem
        Dim objInspector As Inspector
        Dim x, y
        Dim objRDOMail As Redemption.RDOPostItem
        Dim oAttachments As Microsoft.Office.Interop.Outlook.Attachments
        Dim oAttachment As Outlook.Attachment
        Dim strAccountPath As String
        Dim OppParentFolder As Outlook.MAPIFolder
        Dim RecIDSearchMatch As Outlook.Items
        Dim objOppMatch As PostItem
        Dim oppID As String, oppName As String
        Dim strJalviLinFolderID As String
        Dim strJalviLinStoreID As String
        Dim strAutoFileEmails As String
        Dim strSaveExchangeEmail As String
        Dim strSavedEmailFolder As String
        ' Default size limit in bytes; replaced by the registry value read below and restored to
        ' this value wherever that value comes back as 0.
        Dim LargeAttachmentSizeLimit As Double = 1200000
        Dim SoField As String
        Dim OppSOIDField As String
        Dim MatchFound As Boolean
        Dim NoAutoFile As String = "0"
        Dim strEmailAddress As String
        Dim varDoCandidateSearch As String
        Dim addr As Redemption.RDOAddressEntry
        ' True only while AutoFileEmails is held at "0" around the second branch's final message
        ' save, so ErrorHandler knows to set it back to "1".
        Dim bAutoFileHeld As Boolean = False

        ' Messages carrying this exact billing tag are never filed. The tag written after filing
        ' is "SO Auto Filed" without the suffix, so it does not stop a run here; the NoteID
        ' duplicate check below does.
        If pMessage.BillingInformation = "SO Auto Filed (STARTUP)" Then Exit Sub
        Dim JalviLin = Globals.JalviLin_AddIn.Application

        ' CreateSubKey opens the key, creating it if absent, so the reads below do not fail on a
        ' new profile; a missing value yields Nothing, which Convert.ToString turns into an empty
        ' string.
        Dim masterKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        strJalviLinFolderID = System.Convert.ToString(masterKey.GetValue("AccountProfileFolderID"))
        strJalviLinStoreID = System.Convert.ToString(masterKey.GetValue("JalviLinStoreID"))
        strAutoFileEmails = System.Convert.ToString(masterKey.GetValue("AutoFileEmails"))
        strSaveExchangeEmail = System.Convert.ToString(masterKey.GetValue("SaveExchangeEmail"))
        strSavedEmailFolder = System.Convert.ToString(masterKey.GetValue("SavedEmailFolder"))
        varDoCandidateSearch = System.Convert.ToString(masterKey.GetValue("EnableDesktopSearch"))
        ' Redemption session created from this ProgID and logged on with only the sixth Logon
        ' argument given; notes are created through it, and it is logged off and released at
        ' OutOfHere.
        Dim RDO As Redemption.RDOSession = CreateObject("JalviLinOMG.RDOSession")
        RDO.Logon(, , , , , True)

        Dim str As String = ""
        ' A missing value converts to 0, giving str = "0" and the exit below; a stored "1"
        ' becomes 1.0 and then "1".
        str = Convert.ToDouble(masterKey.GetValue("AutoFileEmails"))
        NoAutoFile = Convert.ToDouble(masterKey.GetValue("SaveAllEmails"))

        Dim varSaveEmailOpportunity As String = "0"
        Dim strSaveExchangeCheck As String = ""

        strSaveExchangeCheck = Convert.ToDouble(masterKey.GetValue("SaveExchangeEmail"))
        masterKey.Close()
        ' masterKey is reused for the second key; the key left open here is the one closed at
        ' OutOfHere.
        masterKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        varSaveEmailOpportunity = System.Convert.ToString(masterKey.GetValue("SaveEmailOpportunity"))
        ' A missing value converts to 0, which is replaced by 1200000 before each size comparison.
        LargeAttachmentSizeLimit = System.Convert.ToDouble(masterKey.GetValue("LargeAttachmentSizeLimit"))

        ' AutoFileEmails of "0", or missing, turns filing off. The same value is written
        ' temporarily near the end while the message is saved, so a call made in that window also
        ' stops here.
        If str = "0" Then GoTo OutOfHere

        ' Only messages of normal sensitivity are filed; personal, private and confidential mail
        ' falls through to the cleanup.
        If pMessage.Sensitivity = OlSensitivity.olNormal Then
            If pMessage.Sensitivity = OlSensitivity.olNormal Then
                y = Nothing
                ' Root folder of the account tree, from the folder and store IDs in the registry;
                ' Account Contacts, Opportunities, Drop Downs and the note folders are looked up
                ' as its subfolders.
                objMAPIFolder = Globals.JalviLin_AddIn.Application.GetNamespace("MAPI").GetFolderFromID(strJalviLinFolderID, strJalviLinStoreID)
                If objMAPIFolder Is Nothing Then
                    GoTo OutOfHere
                End If

                If strSavedEmailFolder = "" Then
                    strSavedEmailFolder = "Email"
                End If

                ' Note folder named by SavedEmailFolder (default "Email"); if no subfolder has
                ' that name, the failed lookup leaves Nothing and Err.Clear discards the error
                ' before the fallback to Notes.
                objOpsMAPIFolder = objMAPIFolder.Folders.Item(strSavedEmailFolder)
                Err.Clear()
                If TypeName(objOpsMAPIFolder) = "Nothing" Then
                    objOpsMAPIFolder = objMAPIFolder.Folders.Item("Notes")
                End If

                ' The same folder opened through Redemption, because notes are added as Redemption
                ' items rather than through the Outlook object model.
                Dim noteFolderRDO = RDO.GetFolderFromID(objOpsMAPIFolder.EntryID, objOpsMAPIFolder.StoreID)

                'Check for duplicate creation
                Dim objDupItems As Outlook.Items
                objDupItems = Nothing
                ' Each note written below stores the source message's EntryID in NoteID, so any
                ' note here with this EntryID means the message was filed before and the run
                ' stops.
                objDupItems = objOpsMAPIFolder.Items.Restrict("@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID" & Chr(34) & " = '" & pMessage.EntryID & "'")

                If TypeName(objDupItems) <> "Nothing" Then
                    If objDupItems.Count > 0 Then
                        objDupItems = Nothing
                        GoTo OutOfHere
                    End If
                End If
                objDupItems = Nothing

                'check for sender email address
                y = pMessage

                ' For an SMTP sender only the address is taken and the Account Contacts search in
                ' the Else branch is skipped; other sender types must match a contact before any
                ' filing.
                If y.SenderEmailType = "SMTP" Then
                    strEmailAddress = y.SenderEmailAddress
                Else
                    If y.SenderEmailType = "EX" Then
                        ' Exchange senders are resolved to their primary SMTP address only when
                        ' SaveExchangeEmail is "1"; otherwise the message is not filed.
                        If strSaveExchangeEmail = "1" Then
                            strEmailAddress = y.Sender.GetExchangeUser.PrimarySmtpAddress
                        Else
                            GoTo OutOfHere
                        End If
                    Else
                        strEmailAddress = y.SenderEmailAddress
                    End If

                    strAddress = strEmailAddress

                    myForm.Label1.Text = " Searching for " & pMessage.SenderName
                    myForm.Label1.Refresh()
                    myForm.Show()
                    If strAddress = "" Then
                        GoTo OutOfHere
                    End If

                    strFilterAddress = Replace(strEmailAddress, "'", "''")
                    ' With EnableDesktopSearch "1" the filter uses ci_phrasematch, which relies on
                    ' the store's content index; otherwise a Like '%address%' substring match is
                    ' used on the same three contact properties.
                    If varDoCandidateSearch = "1" Then
                        sSearchCriteria = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " ci_phrasematch '" & strFilterAddress & "' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " ci_phrasematch '%" & strFilterAddress & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f" & Chr(34) & " ci_phrasematch '%" & strFilterAddress & "%'"
                    Else
                        sSearchCriteria = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & strFilterAddress & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & strFilterAddress & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f" & Chr(34) & " Like '%" & strFilterAddress & "%'"
                    End If

                    ' Only the first matching contact is used; an empty result stops the run.
                    objItems = objMAPIFolder.Folders.Item("Account Contacts").Items.Restrict(sSearchCriteria)
                    If TypeName(objItems) = "Nothing" Then
                        GoTo OutOfHere
                    End If

                    '20130307 See if the contact is valid
                    If objItems.Count > 0 Then
                        objContact = objItems.Item(1)
                    Else
                        GoTo OutOfHere
                    End If
                End If

                ' A message with an empty To line is not filed.
                If y.To = "" Then
                    y = Nothing
                    objInspector = Nothing

                Else
                    If strSavedEmailFolder = "" Then
                        str = "Email"
                    End If
                    objFwdMsg = Nothing
                    objContact = Nothing

                    Dim drpQuote As PostItem
                    ' An 'Opportunity Email' record in Drop Downs configures the subject match:
                    ' its Subject is the marker text, its 'Other' property names the opportunity
                    ' property holding the ID, and TextBox1 on its Description form page gives the
                    ' ID length. Without the record the defaults Quote#, Quote Number and 9 apply.
                    drpQuote = objMAPIFolder.Folders("Drop Downs").Items.Find("[RecordType] = 'Opportunity Email'")
                    Dim RecIDIndex As Integer
                    Dim strRecIDIndex As String
                    If drpQuote Is Nothing Then
                        SoField = "Quote#"
                        strRecIDIndex = "Quote Number"
                        RecIDIndex = 9
                    Else
                        SoField = drpQuote.Subject
                        strRecIDIndex = drpQuote.UserProperties("Other").Value
                        strRecIDIndex = Replace(strRecIDIndex, " ", "%20")
                        Dim tpage1 As Object
                        Dim it1 As Object
                        tpage1 = drpQuote.GetInspector.ModifiedFormPages("Description")
                        it1 = tpage1.Controls("TextBox1")
                        RecIDIndex = it1.Value
                        tpage1 = Nothing
                        it1 = Nothing
                    End If
                    If InStr(y.Subject, SoField) > 0 Then
                        ' The ID is the RecIDIndex characters right after the marker, including
                        ' any space. With the defaults and the subject "Re: Quote#123456789
                        ' update", InStr gives 5, 5 + 6 = 11, and Mid(subject, 11, 9) returns
                        ' "123456789".
                        OppSOIDField = Mid(y.Subject, InStr(y.Subject, SoField) + Len(SoField), RecIDIndex)
                        OppParentFolder = objMAPIFolder.Folders("Opportunities")
                        Dim strSqlMatch As String
                        'Had to use %20 for spaces in the Quote # and Rec # because of some weird characters were returned when searched using spaces
                        strSqlMatch = "@SQL=(" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & strRecIDIndex & Chr(34) & " Like '%" & Replace(OppSOIDField, "'", "''") & "%')"

                        ' Like '%id%' matches the ID anywhere in the named property; when several
                        ' opportunities match, the first in the restricted collection is used.
                        RecIDSearchMatch = OppParentFolder.Items.Restrict(strSqlMatch)

                        If RecIDSearchMatch.Count > 0 Then
                            'SQL matched
                            MatchFound = True
                            objOppMatch = RecIDSearchMatch.Item(1)
                        End If
                        OppParentFolder = Nothing
                        RecIDSearchMatch = Nothing
                    End If

                    ' Opportunity branch: the note takes its account, contact and opportunity
                    ' fields from the matched opportunity rather than from the sender's contact.
                    If MatchFound = True Then
                        ' Only creating the item runs under ErrorHandler, so a note that cannot be
                        ' created is reported and the run ends through the cleanup; the copies
                        ' after it go back to Resume Next, so a property the opportunity lacks is
                        ' left unset.
                        On Error GoTo ErrorHandler
                        objRDOMail = noteFolderRDO.Items.Add("IPM.Post.Note")
                        objRDOMail.UserProperties.AddDefaultFormProperties()
                        On Error Resume Next

                        objRDOMail.UserProperties("AccountID").Value = objOppMatch.UserProperties("AccountID").Value
                        strAccountPath = objOppMatch.UserProperties("AccountID").Value

                        objRDOMail.UserProperties("ContactID").Value = objOppMatch.UserProperties("ContactID").Value
                        objRDOMail.UserProperties("Account Manager").Value = objOppMatch.UserProperties("Account Manager").Value
                        objRDOMail.UserProperties("Alignment").Value = objOppMatch.UserProperties("Alignment").Value
                        objRDOMail.UserProperties("Type").Value = "Email (Received)"
                        ' Links the note to the source message; the duplicate check near the top
                        ' searches NoteID for this value.
                        objRDOMail.UserProperties("NoteID").Value = pMessage.EntryID
                        objRDOMail.UserProperties("Creator").Value = GetUserName()
                        objRDOMail.UserProperties("Last Changed By").Value = GetUserName()
                        ' The note is stamped as received and sent now by the current Outlook
                        ' user, resolved to a Redemption address entry; the original sender and
                        ' sent time go into user properties further down.
                        objRDOMail.ReceivedTime = Now
                        addr = RDO.AddressBook.GetAddressEntryFromID(Globals.JalviLin_AddIn.Application.Session.CurrentUser.EntryID)
                        objRDOMail.SentOn = Now
                        objRDOMail.SentOnBehalfOf = addr
                        objRDOMail.Sender = addr
                        objRDOMail.SenderName = addr.Name
                        ' The note body is always HTML-formatted; HTML bodies are copied as they
                        ' are, and plain bodies are written to Body after two blank lines.
                        objRDOMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                        objRDOMail.Subject = y.Subject
                        If y.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                            objRDOMail.HTMLBody = y.HTMLBody
                        Else
                            objRDOMail.Body = vbNewLine & vbNewLine & y.Body
                        End If

                        ' These assignments repeat or extend the ones above; where a property is
                        ' set twice, the later value is the one saved.
                        objRDOMail.UserProperties("Account Manager").Value = objOppMatch.UserProperties("Account Manager").Value
                        objRDOMail.UserProperties("Team").Value = objOppMatch.UserProperties("Team").Value
                        objRDOMail.UserProperties("Account Name").Value = objOppMatch.UserProperties("Account Name").Value
                        objRDOMail.UserProperties("Contact Name").Value = objOppMatch.UserProperties("Contact Name").Value
                        objRDOMail.UserProperties("AccountID").Value = objOppMatch.UserProperties("AccountID").Value
                        objRDOMail.UserProperties("ContactID").Value = objOppMatch.UserProperties("ContactID").Value
                        objRDOMail.UserProperties("OppID").Value = objOppMatch.UserProperties("OppID").Value
                        objRDOMail.UserProperties("Opportunity Name").Value = objOppMatch.UserProperties("Opportunity Name").Value
                        ' Activity Date ends up as the message's SentOn, since the next assignment
                        ' overwrites Now.
                        objRDOMail.UserProperties("Activity Date").Value = Now
                        'save received info
                        objRDOMail.UserProperties("Activity Date").Value = y.SentOn
                        objRDOMail.UserProperties("Original Sender").Value = y.SenderName
                        objRDOMail.UserProperties("Original Sent Time").Value = y.SentOn

                        ' The save result is only reported; processing continues after the message
                        ' box, and the note is saved again after the attachment step.
                        Err.Clear()
                        objRDOMail.Save()
                        If Err.Number > 0 Then
                            MsgBox("Note not saved " & Err.Description)
                        End If
                        ' A 0 limit, from a missing registry value, falls back to 1200000 bytes.
                        If LargeAttachmentSizeLimit = 0 Then
                            LargeAttachmentSizeLimit = 1200000
                        End If

                        ' Messages smaller than the limit are embedded whole. For larger ones,
                        ' each attachment over 10,000 bytes has its file name put at the top of
                        ' the note body, so with big attachments A then B the body starts
                        ' B<BR>A<BR>. With a 1200000 limit, a 900,000-byte message is embedded and
                        ' a 1,500,000-byte one is listed.
                        If pMessage.Size < LargeAttachmentSizeLimit Then
                            'Add Attachments
                            objRDOMail.Attachments.Add(pMessage, , , pMessage.Subject)
                        Else

                            oAttachments = pMessage.Attachments

                            For Each oAttachment In oAttachments
                                If oAttachment.Size > 10000 Then
                                    objRDOMail.HTMLBody = oAttachment.FileName & "<BR>" & objRDOMail.HTMLBody
                                End If

                            Next
                            oAttachments = Nothing
                            Err.Clear()

                        End If
                        Err.Clear()
                        ' Second save persists the embedded message or the prepended file names.
                        objRDOMail.Save()

                        ' The source message is marked as filed: an unflagged message becomes
                        ' flag-complete, an existing flag is kept, and FlagRequest and
                        ' BillingInformation are set to "SO Auto Filed".
                        If pMessage.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                            pMessage.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                        End If
                        pMessage.FlagRequest = "SO Auto Filed"
                        pMessage.BillingInformation = "SO Auto Filed"

                        ' AutoFileEmails is held at "0" while the message is saved and pending
                        ' window messages are pumped, so any call of this method made meanwhile
                        ' exits at the AutoFileEmails check; afterwards it is set to "1".
                        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "AutoFileEmails", "0")
                        pMessage.Save()
                        System.Windows.Forms.Application.DoEvents()
                        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "AutoFileEmails", "1")

                        ' Under Resume Next this reports an error raised by any statement since
                        ' the last Err.Clear, including the message save.
                        If Err.Number = 0 Then
                            'so we don't pop up a message with the public folder moves
                        Else
                            MsgBox("Note was not saved " & Err.Description)

                        End If


                    Else
                        'no match for opportunity so..just file
                        objFolder = objMAPIFolder.Folders.Item("Account Contacts")
                        ' Without an Account Contacts folder nothing is filed.
                        If TypeName(objFolder) = "Nothing" Then
                            GoTo OutOfHere
                        End If
                        'option if sent from outlook and no response yet is sender email
                        y = pMessage
                        ' The sender is resolved again for this branch; it also runs for SMTP
                        ' senders, which skipped the earlier contact search.
                        If y.SenderEmailType = "EX" Then

                            If strSaveExchangeEmail = "1" Then
                                strEmailAddress = y.Sender.GetExchangeUser.PrimarySmtpAddress
                            Else

                                GoTo OutOfHere
                            End If

                        Else
                            strEmailAddress = y.SenderEmailAddress
                        End If

                        strAddress = strEmailAddress

                        If strAddress = "" Then
                            GoTo OutOfHere
                        End If

                        strFilterAddress = Replace(strEmailAddress, "'", "''")
                        ' This search always uses Like, whatever EnableDesktopSearch says.
                        sSearchCriteria = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & strFilterAddress & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & strFilterAddress & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & strFilterAddress & "%'"
                        objItems = objMAPIFolder.Folders.Item("Account Contacts").Items.Restrict(sSearchCriteria)

                        If TypeName(objItems) = "Nothing" Then
                            Exit Sub
                        End If

                        '20130307 See if the contact is valid
                        If objItems.Count > 0 Then
                            ' The first matching contact becomes the source of the note's account
                            ' and contact fields.
                            objContact = objItems.Item(1)
                        Else
                            GoTo OutOfHere
                        End If

                        'option to not file (on a contact level setting) for family members...aka get children and spouse emails out of the individual's SO file

                        MatchFound = False

                        ' A contact item that could not be read ends the run.
                        If TypeName(objContact) = "Nothing" Then
                            If MatchFound = True Then

                            Else
                                GoTo OutOfHere
                            End If
                        End If


                        Dim donotcheck As Boolean = False

                        ' A contact flagged Do Not Autofile is not filed. If the property is
                        ' missing, the failed read is skipped and donotcheck stays False, so
                        ' filing continues.
                        donotcheck = objContact.UserProperties("Do Not Autofile").Value
                        If donotcheck = True Then GoTo OutOfHere

                        'Check for an alternate folder to file email in
                        Dim privateCheck As Boolean = False

                        ' Same rule: a missing Private Folder property leaves privateCheck False
                        ' and the default note folder is used.
                        privateCheck = objContact.UserProperties("Private Folder").Value

                        If privateCheck = True Then
                            ' The contact can redirect its notes to its own folder. If that folder
                            ' can't be opened, Notes is used. noteFolderRDO must be reopened because
                            ' the note is created through it.
                            objOpsMAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(objContact.UserProperties("PrivateEntryID").Value, objContact.UserProperties("PrivateStoreID").Value)
                            If TypeName(objOpsMAPIFolder) = "Nothing" Then objOpsMAPIFolder = objMAPIFolder.Folders.Item("Notes")
                            noteFolderRDO = RDO.GetFolderFromID(objOpsMAPIFolder.EntryID, objOpsMAPIFolder.StoreID)
                        End If

                        'option to automatically file the email under the contact's latest opportunity
                        If varSaveEmailOpportunity = "1" Then
                            oppID = ""
                            oppName = ""
                            Dim objMyOpps, objOB As Object
                            ' The contact's opportunities, newest ReceivedTime first; the first
                            ' one supplies OppID and Opportunity Name. With no opportunities the
                            ' indexed read fails, objOB stays Nothing and both values stay empty
                            ' strings.
                            objMyOpps = objMAPIFolder.Folders.Item("Opportunities").Items.Restrict("[ContactID] = '" & objContact.UserProperties("ContactID").Value & "'")
                            objMyOpps.Sort("[ReceivedTime]", True)
                            objOB = objMyOpps(1)
                            If TypeName(objOB) <> "Nothing" Then
                                oppID = objOB.UserProperties("OppID").Value
                                oppName = objOB.UserProperties("Opportunity Name").Value
                            End If
                            objMyOpps = Nothing
                            objOB = Nothing

                        End If

                        'create a note
                        On Error GoTo ErrorHandler
                        ' Created the same way as in the opportunity branch, in the note folder
                        ' chosen above, which may be the contact's private folder.
                        objRDOMail = noteFolderRDO.Items.Add("IPM.Post.Note")
                        objRDOMail.UserProperties.AddDefaultFormProperties()
                        On Error Resume Next
                        objRDOMail.UserProperties("AccountID").Value = objContact.UserProperties("AccountID").Value
                        strAccountPath = objContact.UserProperties("AccountID").Value

                        objRDOMail.UserProperties("ContactID").Value = objContact.UserProperties("ContactID").Value
                        objRDOMail.UserProperties("Account Manager").Value = objContact.UserProperties("Account Manager").Value
                        objRDOMail.UserProperties("Team").Value = objContact.UserProperties("Team").Value
                        objRDOMail.UserProperties("Alignment").Value = objContact.UserProperties("Alignment").Value
                        ' Account and contact names come from the contact's own CompanyName and
                        ' FullName, not from user properties.
                        objRDOMail.UserProperties("Account Name").Value = objContact.CompanyName
                        objRDOMail.UserProperties("Contact Name").Value = objContact.FullName


                        objRDOMail.UserProperties("Type").Value = "Email (Received)"
                        ' y is the same message as pMessage here, so the duplicate check finds
                        ' this note by the message's EntryID.
                        objRDOMail.UserProperties("NoteID").Value = y.EntryID
                        objRDOMail.UserProperties("Last Changed By").Value = GetUserName()
                        ' Empty strings unless the latest-opportunity option filled them.
                        objRDOMail.UserProperties("Opportunity Name").Value = oppName
                        objRDOMail.UserProperties("OppID").Value = oppID
                        objRDOMail.ReceivedTime = Now
                        addr = RDO.AddressBook.GetAddressEntryFromID(Globals.JalviLin_AddIn.Application.Session.CurrentUser.EntryID)
                        objRDOMail.SentOn = Now
                        objRDOMail.SentOnBehalfOf = addr
                        objRDOMail.Sender = addr
                        objRDOMail.SenderName = addr.Name
                        objRDOMail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                        objRDOMail.Subject = y.Subject
                        If y.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                            objRDOMail.HTMLBody = y.HTMLBody
                        Else
                            objRDOMail.Body = vbNewLine & vbNewLine & y.Body
                        End If

                        If MatchFound = True Then
                            objRDOMail.UserProperties("Account Manager").Value = objOppMatch.UserProperties("Account Manager").Value
                            objRDOMail.UserProperties("Team").Value = objOppMatch.UserProperties("Team").Value
                            objRDOMail.UserProperties("Account Name").Value = objOppMatch.UserProperties("Account Name").Value
                            objRDOMail.UserProperties("Contact Name").Value = objOppMatch.UserProperties("Contact Name").Value
                            objRDOMail.UserProperties("AccountID").Value = objOppMatch.UserProperties("AccountID").Value
                            objRDOMail.UserProperties("ContactID").Value = objOppMatch.UserProperties("ContactID").Value
                            objRDOMail.UserProperties("OppID").Value = objOppMatch.UserProperties("OppID").Value
                            objRDOMail.UserProperties("Opportunity Name").Value = objOppMatch.UserProperties("Opportunity Name").Value
                        End If


                        objRDOMail.UserProperties("Activity Date").Value = Now
                        'save received info
                        objRDOMail.UserProperties("Activity Date").Value = y.SentOn
                        objRDOMail.UserProperties("Original Sender").Value = y.SenderName
                        objRDOMail.UserProperties("Original Sent Time").Value = y.SentOn
                        Err.Clear()
                        objRDOMail.Save()

                        If Err.Number > 0 Then
                            MsgBox("Note was not saved " & Err.Description)
                        End If
                        If LargeAttachmentSizeLimit = 0 Then
                            LargeAttachmentSizeLimit = 1200000
                        End If
                        ' Same embed-or-list rule as the opportunity branch, but attachments over
                        ' 1,000 bytes are listed here, so a 5,000-byte attachment appears in this
                        ' branch's list and not in the other's.
                        If pMessage.Size < LargeAttachmentSizeLimit Then
                            'Add Attachments
                            objRDOMail.Attachments.Add(pMessage, , , pMessage.Subject)
                        Else

                            oAttachments = pMessage.Attachments

                            For Each oAttachment In oAttachments
                                If oAttachment.Size > 1000 Then
                                    objRDOMail.HTMLBody = oAttachment.FileName & "<BR>" & objRDOMail.HTMLBody
                                End If
                            Next
                            Err.Clear()
                            oAttachments = Nothing

                        End If

                        Err.Clear()
                        objRDOMail.Save()
                        Err.Clear()

                        If pMessage.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                            pMessage.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                        End If

                        If pMessage.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                            pMessage.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                        End If
                        pMessage.FlagRequest = "SO Auto Filed"
                        pMessage.BillingInformation = "SO Auto Filed"
                        Err.Clear()

                        On Error GoTo ErrorHandler


                        ' The hold is tracked and the save runs under ErrorHandler, so a failing
                        ' save still ends with AutoFileEmails set back to "1" by the handler.
                        bAutoFileHeld = True
                        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "AutoFileEmails", "0")

                        pMessage.Save()
                        System.Windows.Forms.Application.DoEvents()
                        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "AutoFileEmails", "1")
                        bAutoFileHeld = False
                        On Error Resume Next
                        If Err.Number > 0 Then
                            MsgBox("The note was not saved. " & Err.Description, MsgBoxStyle.Critical, "JalviLin Create Note")
                        Else

                        End If
                        objContact = Nothing

                    End If
                End If
            End If
        End If


' Exits taken with GoTo OutOfHere and with the error handler release their objects here.
OutOfHere:

        ' Closes the SOFTWARE\JalviLin key; the Office options key was closed right after its
        ' reads.
        If masterKey IsNot Nothing Then masterKey.Close()
        If RDO IsNot Nothing Then
            ' Logs off and releases the Redemption COM object so the session does not outlive the
            ' call.
            RDO.Logoff()
            If System.Runtime.InteropServices.Marshal.IsComObject(RDO) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(RDO)
        End If
        RDO = Nothing
        y = Nothing
        x = Nothing
        objRDOMail = Nothing
        objContact = Nothing
        objOpp = Nothing
        objFwdMsg = Nothing
        objFolder = Nothing
        objMAPIFolder = Nothing
        objItem = Nothing
        OppParentFolder = Nothing
        objOppMatch = Nothing
        RecIDSearchMatch = Nothing
        ' The wait form is hidden and disposed even if it was never shown, as for SMTP senders.
        myForm.Hide()
        myForm.Close()
        myForm.Dispose()

        Exit Sub


' Reached from note creation and from the second branch's final save. Shows the error, restores
' AutoFileEmails if it was held at "0", then leaves through the shared cleanup.
ErrorHandler:
        MsgBox(Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "JalviLin")
        If bAutoFileHeld Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin", "AutoFileEmails", "1")
        End If
        GoTo OutOfHere

    End Sub


End Class
