' Files one received email into a shared Outlook folder tree as a post note, driven by settings
' read from two registry keys. The method resolves the mail through the Outlook session and a
' Redemption session. It passes a chain of gates: filing is enabled, sensitivity is normal, the
' root and notes folders exist, no note with this EntryID exists, and the sender address is
' usable. It then looks for an opportunity number in the subject. If one matches, the note copies
' the opportunity's fields; if not, it copies the fields of the contact matched by sender address.
' The email is then saved as an .eml file or attached, and marked as filed.
#Region "Imports"

Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.IO
Imports Redemption
Imports System.Net.Mail
Imports Topaz
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports EASendMailObjLib

#End Region

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Files the email with EntryID MyEntryID as a note in the SalesOutlook notes folder. The note
    ''' is linked either to an opportunity whose number appears in the subject or to the contact
    ''' matching the sender, and the email is then marked as filed. Every early exit goes through
    ''' exitsub.
    ''' </summary>
    Public Sub AutomaticCreateNoteBACKUP82021(ByVal MyEntryID As String)

        ' Resume Next is the default for the whole method, so a failing property read or call is
        ' skipped and leaves its target unchanged. Errors are only acted on where Err is tested
        ' explicitly, or inside the short stretches switched to err1.
        On Error Resume Next

        'goes out to SO! and finds the email for the next task and shows
        'how to use 1 level of OR in a SQL query

        'creates a note
        Dim fm As New frmWait
        Dim NewFileName As String
        Dim senderAddress As String
        Dim PrimarySMTPAddress As String
        Dim ESMPrimaryEmail As String
        Dim Success As Boolean
        Dim SearchString As String = ""
        Dim myContactsList As Outlook.Items
        Dim sPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim mfSalesOutlook As Outlook.MAPIFolder
        Dim ContactsFolder As Outlook.MAPIFolder
        Dim ContactNotesFolder As Outlook.Items
        Dim ContactItem As Outlook.ContactItem
        Dim PostItem As Outlook.PostItem
        Dim NotesFolder As Object
        Dim ContactInsp As Outlook.Inspector
        Dim rdoMail As New RDOMail
        Dim safeMailItem As Redemption.SafeMailItem
        Dim rdoItems As Object
        Dim rdoNote As RDOPostItem
        Dim atts As Outlook.Attachments
        Dim AccountID As String
        Dim Search As String
        Dim ContactEmailAddress As String
        Dim FolderPath As Outlook.MAPIFolder
        Dim opportunityNumber As String
        Dim rdoCurrentUser As Redemption.RDOAddressEntry
        Dim rdoSession1 As Redemption.RDOSession
        Dim OppItems0 As Object
        Dim OppItem As Outlook.PostItem
        Dim Filter As String
        Dim OppFolder As Outlook.MAPIFolder
        Dim FoundOpp As Boolean
        Dim OppsFolder As Outlook.MAPIFolder
        Dim AttachmentsCount As Integer
        Dim oFormPages As Object
        Dim oTextbox As Object

        Dim AutoFileEmailsSize As Double = 1200000
        Dim SearchText As String
        Dim Length As Integer
        Dim Subject1 As String
        Dim OppCustomField As String
        Dim OppIDLength As Integer

        Dim SaveEmail As String
        Dim NewEmailSaveOppOnly As String
        Dim FoundOppItem As Outlook.PostItem
        Dim EsmEmailUserName As String
        Dim EsmPWd As String

        Dim BypassPassword As String

        Dim regkey As Microsoft.Win32.RegistryKey
        regkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim AccountIDFolderID As String
        AccountIDFolderID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim AccountIDStoreID As String
        AccountIDStoreID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        Dim AutoFileEmails As String

        AutoFileEmails = Convert.ToString(regkey.GetValue("AutoFileEmails"))
        Dim SaveExchangeEmail As String

        SaveExchangeEmail = Convert.ToString(regkey.GetValue("SaveExchangeEmail"))
        Dim SaveEmailFolderName As String
        SaveEmailFolderName = Convert.ToString(regkey.GetValue("SavedEmailFolder"))
        Dim EnableDesktopSearch As String
        EnableDesktopSearch = Convert.ToString(regkey.GetValue("EnableDesktopSearch"))

        Dim AttachmentOneDrivePath As String

        Dim rdoCurrentUserID As Redemption.RDOAddressEntry

        Dim mimeMailItem As Outlook.MailItem
        Dim MyObject As Outlook.MailItem
        ' If the EntryID does not resolve to a MailItem, the cast fails and Resume Next leaves
        ' mimeMailItem as Nothing. Every later read through the wrapper then fails silently.
        mimeMailItem = CType(olapp.Session.GetItemFromID(MyEntryID), Outlook.MailItem)
        ' The Redemption session is created late-bound through its registered ProgID and logged on
        ' here. Cleanup logs it off, so every exit must pass through exitsub.
        rdoSession1 = CreateObject("SalesOutlookOMG.RDOSession")
        rdoSession1.Logon()

        SaveEmail = ""

        ' Registry value names are case-insensitive, so this reads the same AutoFileEmails value
        ' as above. Only an explicit "0" turns filing off; a missing value reads as an empty
        ' string and lets filing continue.
        SaveEmail = Convert.ToString(regkey.GetValue("AutoFIleEmails"))

        Dim TrackEmail As String = "0"
        Dim x As Integer

        TrackEmail = Convert.ToDouble(regkey.GetValue("SaveAllEmails"))


        Dim SaveEmailOpportunity As String
        SaveEmailOpportunity = "0"
        BypassPassword = "" 'Clear variable
        BypassPassword = Convert.ToDouble(regkey.GetValue("SaveExchangeEmail"))

        ' From here on regkey points at the second key, so the opportunity option and the
        ' attachment size limit come from a different place than the settings above.
        regkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")

        SaveEmailOpportunity = Convert.ToString(regkey.GetValue("SaveEmailOpportunity"))
        'this limit moved to new maint form to support user preference but will not match sales admin preference
        AutoFileEmailsSize = Convert.ToDouble(regkey.GetValue("LargeAttachmentSizeLimit"))

        If SaveEmail = "0" Then
            GoTo exitsub
        End If

        ' The SafeMailItem wraps the Outlook item, and sender, body, size and flag properties are
        ' read through it. rdoMail is the RDO form of the same message and is the object written
        ' to disk when a OneDrive path is set.
        safeMailItem = CreateObject("SalesOutlookOMG.SafeMailItem")
        safeMailItem.Item = mimeMailItem
        rdoMail = rdoSession1.GetRDOObjectFromOutlookObject(mimeMailItem)

        ' Only mail with normal sensitivity is filed. Private, personal and confidential mail
        ' leaves at once.
        If safeMailItem.Sensitivity <> Microsoft.Office.Interop.Outlook.OlSensitivity.olNormal Then
            GoTo exitsub


        Else

            If safeMailItem.Sensitivity = Microsoft.Office.Interop.Outlook.OlSensitivity.olNormal Then

                ' The root folder is located from the folder and store IDs stored in the registry.
                ' Without it none of the named subfolders can be reached.
                mfSalesOutlook = olapp.Session.GetFolderFromID(AccountIDFolderID, AccountIDStoreID)
                If mfSalesOutlook Is Nothing Then
                    GoTo exitsub
                End If

                If SaveEmailFolderName = "" Then
                    SaveEmailFolderName = "Email"
                End If
                ' Indexing Folders with a name that does not exist raises an error. Resume Next
                ' leaves NotesFolder0 as Nothing, the error is cleared, and the "Notes" subfolder
                ' is used instead.
                Dim NotesFolder0 As Outlook.MAPIFolder = mfSalesOutlook.Folders(SaveEmailFolderName)
                Err.Clear()
                If TypeName(NotesFolder0) = "Nothing" Then
                    NotesFolder0 = mfSalesOutlook.Folders("Notes")
                End If
                ' A notes folder with no user-defined properties lacks the custom fields the note
                ' is filled with, so nothing is filed.
                If NotesFolder0.UserDefinedProperties.Count = 0 Then
                    GoTo exitsub
                End If
                ' rdoFolder is taken here and taken again at 500 when the contact has a private
                ' folder; notes are created in it at 298 and 530.
                Dim rdoFolder As RDOFolder = rdoSession1.GetFolderFromID(NotesFolder0.EntryID, NotesFolder0.StoreID)
                Dim NewEmailItems As Outlook.Items = Nothing
                ' This is the duplicate check. A note whose named NoteID property equals this
                ' mail's EntryID means the mail was already filed, and the method exits.
                NewEmailItems = NotesFolder0.Items.Restrict("@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID" & Chr(34) & " = '" & safeMailItem.EntryID & "'")

                If TypeName(NewEmailItems) <> "Nothing" Then
                    If NewEmailItems.Count > 0 Then
                        NewEmailItems = Nothing
                        GoTo exitsub
                    End If
                End If

                NewEmailItems = Nothing

                ' SMTP senders use their address directly. Exchange senders are converted to their
                ' primary SMTP address, but only when SaveExchangeEmail is "1"; otherwise the mail
                ' is skipped. Any other sender type falls back to SenderEmailAddress.
                If safeMailItem.SenderEmailType = "SMTP" Then
                    senderAddress = safeMailItem.SenderEmailAddress
                Else
                    If safeMailItem.SenderEmailType = "EX" Then
                        If SaveExchangeEmail = "1" Then
                            senderAddress = safeMailItem.Sender.GetExchangeUser.PrimarySmtpAddress
                        Else
                            GoTo exitsub
                        End If
                    Else
                        senderAddress = safeMailItem.SenderEmailAddress
                    End If

                    ESMPrimaryEmail = senderAddress

                    ' The wait form is shown only on this non-SMTP path. Cleanup hides and
                    ' disposes it whether or not it was shown.
                    fm.Label1.Text = " Searching for " & safeMailItem.SenderName
                    fm.Label1.Refresh()
                    fm.Show()

                    If ESMPrimaryEmail = "" Then
                        GoTo exitsub


                    Else

                        If EnableDesktopSearch = "1" Then
                            SearchString = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " ci_phrasematch '" & Replace(senderAddress, "'", "''") & "' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " ci_phrasematch '%" & Replace(senderAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f" & Chr(34) & " ci_phrasematch '%" & Replace(senderAddress, "'", "''") & "%'"

                        Else

                            SearchString = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & Replace(senderAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & Replace(senderAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f" & Chr(34) & " Like '%" & Replace(senderAddress, "'", "''") & "%'"
                        End If
                    End If


                    ' For non-SMTP senders this lookup acts as a gate: with no matching contact
                    ' the method exits. The first match is taken in whatever order Restrict
                    ' returns.
                    myContactsList = mfSalesOutlook.Folders("Account Contacts").Items.Restrict(SearchString)
                    If TypeName(myContactsList) = "Nothing" Then
                        GoTo exitsub
                    Else
                        If myContactsList.Count > 0 Then
                            ContactItem = CType(myContactsList.Item(1), Outlook.ContactItem)
                        Else
                            GoTo exitsub
                        End If
                    End If
                End If

                ' A mail with an empty To line is not filed. Control drops straight to cleanup.
                If safeMailItem.To = "" Then
                    'do nothing
                    safeMailItem = Nothing
                    ContactInsp = Nothing
                Else
                    If SaveEmailFolderName = "" Then

                        SaveEmail = "Email"
                    End If
                    ' ContactItem is cleared before filing, so the contact path below always runs
                    ' its own search rather than reusing the gate's result.
                    PostItem = Nothing
                    ContactItem = Nothing
                    'Find possible opportunity assoicated with the incoming email
                    'this will loop the opportunity custom form to get the 
                    'length of the opportunity number, set length to 9 if not found
                    Dim MyOppItem As Outlook.PostItem

                    ' A configuration record in the Drop Downs folder sets how opportunity numbers
                    ' are found. Its Subject is the marker text and its "Other" property is the
                    ' name of the opportunity field to search. Without the record, the defaults
                    ' are the marker "Quote#", the field "Quote Number" and a length of 9.
                    MyOppItem = CType(mfSalesOutlook.Folders("Drop Downs").Items.Find("[RecordType] = 'Opportunity Email'"), Outlook.PostItem)


                    If MyOppItem Is Nothing Then
                        SearchText = "Quote#"
                        OppCustomField = "Quote%20Number"
                        OppIDLength = 9
                    Else

                        SearchText = MyOppItem.Subject
                        OppCustomField = MyOppItem.UserProperties.Item("Other").Value

                        ' The field name becomes part of a DASL property path, so spaces are
                        ' encoded; for example, "Quote Number" becomes "Quote%20Number".
                        OppCustomField = Replace(OppCustomField, " ", "%20")


                        ' GetInspector opens the form so the text box can be read. If the value
                        ' can't be read or converted, Resume Next leaves OppIDLength at 0, and
                        ' Mid then returns an empty number.
                        oFormPages = MyOppItem.GetInspector.ModifiedFormPages("Description")
                        oTextbox = oFormPages.Controls("TextBox1")
                        OppIDLength = oTextbox.Value
                        oFormPages = Nothing
                        oTextbox = Nothing
                    End If


                    'see if the subject has the opportunity number, if so, hold the entry id and store id
                    'open the opportunity folder and reserint to find the oppID and save with it the
                    'accontact folder will have the old record keeping for the email and contact
                    'the opportunity will reflect the opportunity specific details

                    If InStr(safeMailItem.Subject, SearchText) > 0 Then
                        ' Takes OppIDLength characters right after the marker. Example: in the
                        ' subject "Re: Quote#123456789 update" the marker "Quote#" is found at 5,
                        ' so the number starts at 5 + 6 = 11 and Mid returns "123456789". A space
                        ' after the marker is kept as the first character, and a short subject
                        ' yields fewer characters.
                        opportunityNumber = Mid(safeMailItem.Subject, (InStr(safeMailItem.Subject, SearchText) + Len(SearchText)), OppIDLength)


                        Dim OpportunitiesFolder As Outlook.MAPIFolder = mfSalesOutlook.Folders("Opportunities")
                        Dim Filter0 As String
                        ' Like with % on both sides is a substring match, so a number that is
                        ' contained in a longer stored value also matches. The first match is
                        ' taken.
                        Filter0 = "@SQL=(" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & OppCustomField & Chr(34) & " Like '%" & Replace(opportunityNumber, "'", "''") & "%')"
                        Dim oppItems1 As Outlook.Items = OpportunitiesFolder.Items.Restrict(Filter0)

                        ' An empty opportunityNumber turns the filter into '%%', which would match
                        ' every opportunity, so an empty number is rejected here along with an
                        ' empty result.
                        If TypeName(oppItems1) <> "Nothing" AndAlso opportunityNumber <> "" AndAlso oppItems1.Count > 0 Then
                            FoundOpp = True
                            FoundOppItem = CType(oppItems1(1), Outlook.PostItem)

                        End If

                        'clean up
                        OpportunitiesFolder = Nothing
                        oppItems1 = Nothing

                        'end opp check
                    End If

                    If FoundOpp = True Then

                        ' Only creating the note and adding the folder's form fields run under
                        ' err1. If either fails, the error is shown and the method goes to cleanup
                        ' without marking the mail.
                        On Error GoTo err1

                        'rdomail already create, needed to load in case a file needed to be atached
                        rdoNote = rdoFolder.Items.Add("IPM.Post.Note")
                        rdoNote.UserProperties.AddDefaultFormProperties()

                        ' Back under Resume Next, any property missing on the opportunity or on
                        ' the note is skipped silently and that field stays blank.
                        On Error Resume Next

                        rdoNote.UserProperties.Item("AccountID").Value = FoundOppItem.UserProperties("AccountID").Value
                        AccountID = FoundOppItem.UserProperties.Item("AccountID").Value
                        rdoNote.UserProperties.Item("ContactID").Value = FoundOppItem.UserProperties("ContactID").Value
                        ' The NS fields are added as text properties before they are assigned,
                        ' since the note may not already carry them.
                        rdoNote.UserProperties.Add("NSContactID", rdoUserPropertyType.olText, True)
                        rdoNote.UserProperties.Add("NSAccountID", rdoUserPropertyType.olText, True)
                        rdoNote.UserProperties.Add("NSNoteID", rdoUserPropertyType.olText, True)
                        rdoNote.UserProperties.Item("NSAccountID").Value = FoundOppItem.UserProperties("NSAccountID").Value
                        rdoNote.UserProperties.Item("NSContactID").Value = FoundOppItem.UserProperties("NSContactID").Value
                        rdoNote.UserProperties.Item("NSOppID").Value = FoundOppItem.UserProperties("NSOppID").Value
                        rdoNote.UserProperties.Item("Account Manager").Value = FoundOppItem.UserProperties("Account Manager").Value
                        rdoNote.UserProperties.Item("Alignment").Value = FoundOppItem.UserProperties("Alignment").Value
                        rdoNote.UserProperties.Item("Type").Value = "Email (Received)"
                        rdoNote.UserProperties.Item("NoteID").Value = safeMailItem.EntryID

                        rdoNote.UserProperties.Item("Creator").Value = GetUserName()
                        rdoNote.UserProperties.Item("Last Changed By").Value = GetUserName()
                        ' The note's received and sent times are the moment of filing. The mail's
                        ' own send time is kept separately in Original Sent Time and Activity
                        ' Date.
                        rdoNote.ReceivedTime = Now
                        rdoCurrentUser = rdoSession1.AddressBook.GetAddressEntryFromID(olapp.Application.Session.CurrentUser.EntryID)
                        rdoNote.SentOn = Now
                        rdoNote.SentOnBehalfOf = rdoCurrentUser
                        rdoNote.Sender = rdoCurrentUser
                        rdoNote.SenderName = rdoCurrentUser.Name
                        ' The note body is HTML; a plain-text body is copied with two leading
                        ' line breaks.
                        rdoNote.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                        rdoNote.Subject = safeMailItem.Subject


                        If safeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                            rdoNote.HTMLBody = safeMailItem.HTMLBody
                        Else
                            rdoNote.Body = vbCrLf & vbCrLf & safeMailItem.Body
                        End If

                        rdoNote.UserProperties.Item("Account Manager").Value = FoundOppItem.UserProperties("Account Manager").Value
                        rdoNote.UserProperties.Item("Team").Value = FoundOppItem.UserProperties("Team").Value

                        rdoNote.UserProperties.Item("Account Name").Value = FoundOppItem.UserProperties("Account Name").Value
                        rdoNote.UserProperties.Item("Contact Name").Value = FoundOppItem.UserProperties("Contact Name").Value
                        rdoNote.UserProperties.Item("AccountID").Value = FoundOppItem.UserProperties("AccountID").Value
                        rdoNote.UserProperties.Item("ContactID").Value = FoundOppItem.UserProperties("ContactID").Value
                        rdoNote.UserProperties.Item("OppID").Value = FoundOppItem.UserProperties("OppID").Value
                        rdoNote.UserProperties.Item("Opportunity Name").Value = FoundOppItem.UserProperties("Opportunity Name").Value
                        ' Activity Date is first set to now, so it still holds a value if reading
                        ' the mail's SentOn fails under Resume Next.
                        rdoNote.UserProperties.Item("Activity Date").Value = Now()
                        rdoNote.UserProperties.Item("Activity Date").Value = safeMailItem.SentOn
                        rdoNote.UserProperties.Item("Original Sender").Value = safeMailItem.SenderName
                        rdoNote.UserProperties.Item("Original Sent Time").Value = safeMailItem.SentOn

                        Err.Clear()
                        ' This first save happens only when the opportunity supplied an OppID. A
                        ' second save further down stores the attachment or file reference added
                        ' after this point.
                        If rdoNote.UserProperties.Item("OppID").Value <> "" Then
                            rdoNote.Save()
                        End If

                        ' Err was cleared just before the save, so a nonzero number here comes
                        ' from the OppID read or from the save itself.
                        If Err.Number > 0 Then
                            MsgBox("Note not saved " & Err.Description)
                        End If


                        ' When a OneDrive path is set, the mail is written there as a file and the
                        ' note stores only the file name. Otherwise the mail is attached to the
                        ' note or summarised in its body.
                        If OneDrivePath <> "" Then
                            Application.DoEvents()
                            ' The file name is built as Account Name-Contact
                            ' Name-Subject-Received-WhoAmI-EntryID. The EntryID at the end keeps
                            ' names unique for mails that share a subject.
                            NewFileName = rdoNote.UserProperties.Item("Account Name").Value & "-" & rdoNote.UserProperties.Item("Contact Name").Value & "-" & safeMailItem.Subject & "-Received-" & WhoAmI & "-" & safeMailItem.EntryID
                            'remove illegal characters from storage file name
                            NewFileName = Replace(NewFileName, "\", " ")
                            NewFileName = Replace(NewFileName, "/", " ")
                            NewFileName = Replace(NewFileName, "'", " ")
                            NewFileName = Replace(NewFileName, ",", " ")
                            NewFileName = Replace(NewFileName, ".", " ")
                            NewFileName = Replace(NewFileName, "  ", " ")
                            NewFileName = Replace(NewFileName, "?", " ")
                            NewFileName = Replace(NewFileName, "&", " ")
                            NewFileName = Replace(NewFileName, "*", " ")
                            NewFileName = Replace(NewFileName, vbCrLf, " ")
                            NewFileName = Replace(NewFileName, "#", " ")
                            NewFileName = Replace(NewFileName, "!", " ")
                            NewFileName = Replace(NewFileName, "+", " ")
                            NewFileName = Replace(NewFileName, "|", " ")
                            NewFileName = Replace(NewFileName, "=", " ")
                            NewFileName = Replace(NewFileName, "$", " ")
                            NewFileName = Replace(NewFileName, "@", " ")
                            NewFileName = Replace(NewFileName, "`", " ")
                            NewFileName = Replace(NewFileName, Chr(34), " ")
                            NewFileName = Replace(NewFileName, "~", " ")
                            NewFileName = Replace(NewFileName, ":", " ")
                            ' The path plus name is capped at 250 characters by cutting the excess
                            ' from the end of the name, where the EntryID sits. For example, a
                            ' 40-character path and a 230-character name give an excess of 20, so
                            ' the name is cut to 210 characters. The backslash and ".eml" are
                            ' added after this check.
                            If Len(OneDrivePath & NewFileName) >= 250 Then
                                Dim Length0 As Int16
                                Length0 = Len(OneDrivePath & NewFileName) - 250
                                NewFileName = Mid(NewFileName, 1, Len(NewFileName) - Length0)
                            End If
                            ' The RFC822 save type matches the .eml extension.
                            rdoMail.SaveAs(OneDrivePath & "\" & NewFileName & ".eml", rdoSaveAsType.olRFC822)
                            rdoNote.UserProperties.Add("OneDriveAttachment", rdoUserPropertyType.olText, True)
                            rdoNote.UserProperties.Item("OneDriveAttachment").Value = NewFileName & ".eml"

                        Else 'add attachment back as it becomes too long otherwise
                            ' A limit of 0 comes from a missing registry value and falls back to
                            ' 1,200,000 bytes.
                            If AutoFileEmailsSize = 0 Then AutoFileEmailsSize = 1200000

                            ' Mail under the limit is attached whole, with its subject as the
                            ' display name. Larger mail is not attached; instead, the name of each
                            ' attachment over 10000 bytes is prepended to the note body. Because
                            ' each name is prepended, the last attachment is listed first.
                            If safeMailItem.Size < AutoFileEmailsSize Then
                                rdoNote.Attachments.Add(safeMailItem, , , safeMailItem.Subject)

                            Else
                                atts = CType(safeMailItem.Attachments, Outlook.Attachments)
                                For Each MyAttachment As Outlook.Attachment In atts
                                    If MyAttachment.Size > 10000 Then
                                        rdoNote.HTMLBody = MyAttachment.FileName & "<BR>" & rdoNote.HTMLBody
                                    End If
                                Next
                                atts = Nothing
                                Err.Clear()

                            End If
                            Err.Clear()

                        End If


                        ' This second save stores the note with its attachment or OneDrive
                        ' reference. It runs only when a ContactID was copied from the
                        ' opportunity.
                        If rdoNote.UserProperties.Item("ContactID").Value <> "" Then  'save it only if the contactrecord was found
                            rdoNote.Save()
                        End If

                        ' An existing flag is left alone and only unflagged mail is marked
                        ' complete. The flag request and billing text both record that the mail
                        ' was auto-filed.
                        If safeMailItem.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olNoFlag Then
                            safeMailItem.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olFlagComplete
                        End If

                        safeMailItem.FlagRequest = "SO Auto Filed"
                        safeMailItem.BillingInformation = "SO Auto Filed"

                        safeMailItem.Save()

                        ' The error state here reflects whatever failed last since the previous
                        ' clear, including the saves of the note and of the mail.
                        If Err.Number = 0 Then
                        Else

                            MsgBox("Note was not saved " & Err.Description)

                        End If


                    Else

                        'keep on going like we never found an opp
                        'this is the code from before any opp record code so they will still work
                        FolderPath = mfSalesOutlook.Folders("Account Contacts")

                        If TypeName(FolderPath) = "Nothing" Then
                            GoTo exitsub

                        End If


                        ' The address is resolved with the same rules as before: Exchange senders
                        ' need SaveExchangeEmail set to "1", and every other type uses
                        ' SenderEmailAddress.
                        If safeMailItem.SenderEmailType = "EX" Then
                            If SaveExchangeEmail = "1" Then
                                senderAddress = safeMailItem.Sender.GetExchangeUser.PrimarySmtpAddress

                            Else

                                GoTo exitsub
                            End If
                        Else
                            senderAddress = safeMailItem.SenderEmailAddress
                        End If

                        ESMPrimaryEmail = senderAddress

                        If ESMPrimaryEmail = "" Then
                            GoTo exitsub


                        End If

                        ' This search always uses Like with % wildcards on all three properties,
                        ' whatever the desktop-search setting.
                        SearchString = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & Replace(senderAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & Replace(senderAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & Replace(senderAddress, "'", "''") & "%'"

                        myContactsList = mfSalesOutlook.Folders("Account Contacts").Items.Restrict(SearchString)
                        If TypeName(myContactsList) = "Nothing" Then
                            ' Cleanup at exitsub logs off the RDO session and closes the wait
                            ' form.
                            GoTo exitsub
                        End If

                        ' As in the gate, the first matching contact is used and no match ends the
                        ' method.
                        If myContactsList.Count > 0 Then
                            ContactItem = CType(myContactsList.Item(1), Outlook.ContactItem)
                        Else
                            GoTo exitsub
                        End If

                        'folder will return one to many records

                        FoundOpp = False

                        If TypeName(ContactItem) = "Nothing" Then
                            If FoundOpp = True Then
                            Else
                                GoTo exitsub
                            End If
                        End If

                        Dim DoNotAutoFile As Boolean = False

                        ' A contact marked Do Not Autofile is never filed. If the property is
                        ' missing, Resume Next leaves the flag False and filing goes on.
                        DoNotAutoFile = ContactItem.UserProperties("Do Not Autofile").Value
                        If DoNotAutoFile = True Then GoTo exitsub


                        Dim PrivateFolder As Boolean = False
                        ' A contact with a private folder has its notes created there, found
                        ' through the EntryID and StoreID stored on the contact. If that folder
                        ' cannot be opened, the shared Notes folder is used. rdoFolder is fetched
                        ' again so that the note is added to the chosen folder.
                        PrivateFolder = ContactItem.UserProperties("Private Folder").Value
                        If PrivateFolder = True Then
                            NotesFolder0 = Nothing
                            NotesFolder0 = olapp.Session.GetFolderFromID(CType(ContactItem.UserProperties.Item("PrivateEntryID").Value, String), ContactItem.UserProperties.Item("PrivateStoreID").Value)
                            If TypeName(NotesFolder0) = "Nothing" Then NotesFolder0 = mfSalesOutlook.Folders("Notes")
                            rdoFolder = rdoSession1.GetFolderFromID(NotesFolder0.EntryID, NotesFolder0.StoreID)
                        End If

                        Dim SaveOppID As String
                        Dim SaveOppName As String

                        ' With the opportunity option on, the contact's opportunities are sorted
                        ' by ReceivedTime with the newest first, and the first one supplies OppID
                        ' and Opportunity Name. If there is none, indexing the empty result fails,
                        ' OppItem0 stays Nothing, and both values remain empty strings.
                        If SaveEmailOpportunity = "1" Then
                            SaveOppID = ""
                            SaveOppName = ""

                            OppItems0 = mfSalesOutlook.Folders("Opportunities").Items.Restrict("[ContactID] = '" & ContactItem.UserProperties.Item("ContactID").Value & "'")

                            OppItems0.Sort("[ReceivedTime]", True)
                            Dim OppItem0 As Object = OppItems0(1)

                            If TypeName(OppItem0) <> "Nothing" Then

                                SaveOppID = OppItem0.UserProperties("OppID").Value
                                SaveOppName = OppItem0.UserProperties("Opportunity Name").Value

                            End If
                            OppItems0 = Nothing
                            OppItem0 = Nothing

                        End If

                        ' As in the opportunity path, a failure to create the note or add its form
                        ' fields goes to err1 and then to cleanup, so the mail is left unmarked.
                        On Error GoTo err1

                        'rdomail already create, needed to load in case a file needed to be atached
                        rdoNote = rdoFolder.Items.Add("IPM.Post.Note")
                        rdoNote.UserProperties.AddDefaultFormProperties()

                        On Error Resume Next
                        ' Account and contact identity, ownership and the NS identifiers are
                        ' copied from the contact. Account and contact names come from the
                        ' contact's standard CompanyName and FullName fields.
                        rdoNote.UserProperties.Item("AccountID").Value = ContactItem.UserProperties("AccountID").Value
                        AccountID = ContactItem.UserProperties.Item("AccountID").Value
                        rdoNote.UserProperties.Item("ContactID").Value = ContactItem.UserProperties("ContactID").Value
                        rdoNote.UserProperties.Item("Account Manager").Value = ContactItem.UserProperties("Account Manager").Value
                        rdoNote.UserProperties.Item("Team").Value = ContactItem.UserProperties("Team").Value
                        rdoNote.UserProperties.Item("Alignment").Value = ContactItem.UserProperties("Alignment").Value
                        rdoNote.UserProperties.Item("Account Name").Value = ContactItem.CompanyName
                        rdoNote.UserProperties.Item("Contact Name").Value = ContactItem.FullName
                        rdoNote.UserProperties.Item("Type").Value = "Email (Received)"
                        rdoNote.UserProperties.Item("NoteID").Value = safeMailItem.EntryID
                        rdoNote.UserProperties.Add("NSContactID", rdoUserPropertyType.olText, True)
                        rdoNote.UserProperties.Add("NSAccountID", rdoUserPropertyType.olText, True)
                        rdoNote.UserProperties.Add("NSNoteID", rdoUserPropertyType.olText, True)
                        rdoNote.UserProperties.Item("NSAccountID").Value = ContactItem.UserProperties("NSAccountID").Value
                        rdoNote.UserProperties.Item("NSContactID").Value = ContactItem.UserProperties("NSContactID").Value
                        rdoNote.UserProperties.Item("Last Changed By").Value = GetUserName()

                        ' These come from the opportunity lookup above. Both are empty when the
                        ' option is off or the contact has no opportunity.
                        rdoNote.UserProperties.Item("Opportunity Name").Value = SaveOppName
                        rdoNote.UserProperties.Item("OppID").Value = SaveOppID

                        rdoNote.ReceivedTime = Now
                        rdoCurrentUser = rdoSession1.AddressBook.GetAddressEntryFromID(olapp.Application.Session.CurrentUser.EntryID)
                        rdoNote.SentOn = Now
                        rdoNote.SentOnBehalfOf = rdoCurrentUser
                        rdoNote.Sender = rdoCurrentUser
                        rdoNote.SenderName = rdoCurrentUser.Name
                        rdoNote.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                        rdoNote.Subject = safeMailItem.Subject


                        If safeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                            rdoNote.HTMLBody = safeMailItem.HTMLBody
                        Else
                            rdoNote.Body = vbCrLf & vbCrLf & safeMailItem.Body
                        End If

                        If FoundOpp = True Then
                            rdoNote.UserProperties.Item("Account Manager").Value = FoundOppItem.UserProperties("Account Manager").Value
                            rdoNote.UserProperties.Item("Team").Value = FoundOppItem.UserProperties("Team").Value
                            rdoNote.UserProperties.Item("Account Name").Value = FoundOppItem.UserProperties("Account Name").Value
                            rdoNote.UserProperties.Item("Contact Name").Value = FoundOppItem.UserProperties("Contact Name").Value
                            rdoNote.UserProperties.Item("AccountID").Value = FoundOppItem.UserProperties("AccountID").Value
                            rdoNote.UserProperties.Item("ContactID").Value = FoundOppItem.UserProperties("ContactID").Value
                            rdoNote.UserProperties.Item("OppID").Value = FoundOppItem.UserProperties("OppID").Value
                            rdoNote.UserProperties.Item("Opportunity Name").Value = FoundOppItem.UserProperties("Opportunity Name").Value

                            rdoNote.UserProperties.Item("NSAccountID").Value = FoundOppItem.UserProperties("NSAccountID").Value
                            rdoNote.UserProperties.Item("NSContactID").Value = FoundOppItem.UserProperties("NSContactID").Value
                            rdoNote.UserProperties.Item("NSOppID").Value = FoundOppItem.UserProperties("NSOppID").Value

                        End If

                        ' As before, Now is written first so that Activity Date still has a value
                        ' if SentOn cannot be read.
                        rdoNote.UserProperties.Item("Activity Date").Value = Now()
                        rdoNote.UserProperties.Item("Activity Date").Value = safeMailItem.SentOn

                        rdoNote.UserProperties.Item("Original Sender").Value = safeMailItem.SenderName
                        rdoNote.UserProperties.Item("Original Sent Time").Value = safeMailItem.SentOn

                        Err.Clear()

                        If Err.Number > 0 Then
                            MsgBox("Note was not saved " & Err.Description)
                        End If

                        ' The file name, the trimming to 250 characters and the choice between an
                        ' .eml file and an attachment follow the same rules as the opportunity
                        ' path.
                        If OneDrivePath <> "" Then
                            Application.DoEvents()
                            NewFileName = rdoNote.UserProperties.Item("Account Name").Value & "-" & rdoNote.UserProperties.Item("Contact Name").Value & "-" & safeMailItem.Subject & "-Received-" & WhoAmI & "-" & safeMailItem.EntryID
                            'remove illegal characters from storage file name
                            NewFileName = Replace(NewFileName, "\", " ")
                            NewFileName = Replace(NewFileName, "/", " ")
                            NewFileName = Replace(NewFileName, "'", " ")
                            NewFileName = Replace(NewFileName, ",", " ")
                            NewFileName = Replace(NewFileName, ".", " ")
                            NewFileName = Replace(NewFileName, "  ", " ")
                            NewFileName = Replace(NewFileName, "?", " ")
                            NewFileName = Replace(NewFileName, "&", " ")
                            NewFileName = Replace(NewFileName, "*", " ")
                            NewFileName = Replace(NewFileName, vbCrLf, " ")
                            NewFileName = Replace(NewFileName, "#", " ")
                            NewFileName = Replace(NewFileName, "!", " ")
                            NewFileName = Replace(NewFileName, "+", " ")
                            NewFileName = Replace(NewFileName, "|", " ")
                            NewFileName = Replace(NewFileName, "=", " ")
                            NewFileName = Replace(NewFileName, "$", " ")
                            NewFileName = Replace(NewFileName, "@", " ")
                            NewFileName = Replace(NewFileName, "`", " ")
                            NewFileName = Replace(NewFileName, Chr(34), " ")
                            NewFileName = Replace(NewFileName, "~", " ")
                            NewFileName = Replace(NewFileName, ":", " ")
                            If Len(OneDrivePath & NewFileName) >= 250 Then
                                Dim Length0 As Int16
                                Length0 = Len(OneDrivePath & NewFileName) - 250
                                NewFileName = Mid(NewFileName, 1, Len(NewFileName) - Length0)
                            End If
                            Application.DoEvents()
                            rdoMail.SaveAs(OneDrivePath & "\" & NewFileName & ".eml", rdoSaveAsType.olRFC822)
                            rdoNote.UserProperties.Add("OneDriveAttachment", rdoUserPropertyType.olText, True)
                            rdoNote.UserProperties.Item("OneDriveAttachment").Value = NewFileName & ".eml"

                        Else 'add attachment back as it becomes too long otherwise
                            If AutoFileEmailsSize = 0 Then AutoFileEmailsSize = 1200000
                            ' On this path, any attachment over 1000 bytes is listed in the body
                            ' when the mail itself is too large to attach.
                            If safeMailItem.Size < AutoFileEmailsSize Then
                                rdoNote.Attachments.Add(safeMailItem, , , safeMailItem.Subject)

                            Else
                                atts = CType(safeMailItem.Attachments, Outlook.Attachments)
                                For Each MyAttachment As Outlook.Attachment In atts
                                    If MyAttachment.Size > 1000 Then
                                        rdoNote.HTMLBody = MyAttachment.FileName & "<BR>" & rdoNote.HTMLBody
                                    End If
                                Next
                                Err.Clear()
                                atts = Nothing

                            End If
                        End If

                        Err.Clear()
                        ' The note is saved only when the contact supplied a ContactID. A failed
                        ' save shows a message and exits before the mail is flagged, so a mail
                        ' whose note was not stored is not marked as filed.
                        If rdoNote.UserProperties.Item("ContactID").Value <> "" Then  'save it only if the contactrecord was found
                            rdoNote.Save()
                        End If
                        If Err.Number <> 0 Then
                            MsgBox("Note was not saved " & Err.Description)
                            GoTo exitsub
                        End If

                        If safeMailItem.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olNoFlag Then
                            safeMailItem.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olFlagComplete
                        End If

                        If safeMailItem.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olNoFlag Then
                            safeMailItem.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olFlagComplete
                        End If

                        safeMailItem.FlagRequest = "SO Auto Filed"
                        safeMailItem.BillingInformation = "SO Auto Filed"
                        Err.Clear()

                        ' Saving the mail's flag changes runs under err1, so a failure shows the
                        ' error and goes to cleanup. Resume Next is restored right after.
                        On Error GoTo err1
                        safeMailItem.Save()
                        On Error Resume Next

                        If Err.Number > 0 Then
                            MsgBox("The note was not saved. " & Err.Description, MsgBoxStyle.Critical, "SalesOutlook Create Note")

                        Else

                        End If
                        ContactItem = Nothing


                    End If
                End If
            End If
        End If

' Cleanup releases the COM references, logs off the RDO session and closes the wait form. Every
' exit lands here.
exitsub:
        ' Every exit path ends here. Logging off closes the session opened at the start, and COM
        ' references are released by setting them to Nothing. The wait form is closed and disposed
        ' even on paths where it was never shown.
        rdoSession1.Logoff()
        rdoSession1 = Nothing
        safeMailItem = Nothing
        rdoItems = Nothing
        rdoNote = Nothing
        ContactItem = Nothing
        ContactNotesFolder = Nothing
        PostItem = Nothing
        ContactsFolder = Nothing
        mfSalesOutlook = Nothing
        NotesFolder = Nothing
        FolderPath = Nothing
        FoundOppItem = Nothing
        OppItem = Nothing

        fm.Hide()
        fm.Close()
        fm.Dispose()


        Exit Sub

' err1 is reached only from the short stretches that switch to it: creating the note and saving
' the mail. It reports the error number and description, then continues to the shared cleanup.
err1:
        MsgBox(Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "SalesOutlook")

        GoTo exitsub

    End Sub

End Class
