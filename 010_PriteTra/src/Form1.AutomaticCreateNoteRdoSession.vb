' Files one received Outlook mail, given by its EntryID, as a note item in a profile folder found
' through IDs stored in the registry. It reads its settings from two registry keys and skips mail
' that is not of normal sensitivity or that already has a note. It then checks the sender against
' the "Account Contacts" folder and looks for an opportunity whose ID appears in the subject after
' a configurable marker. With an opportunity, the note copies that opportunity's fields; otherwise
' it copies the matching contact's fields, and optionally the contact's newest opportunity. The
' mail is saved as an .eml file under a per-account folder, or embedded in the note, and is then
' flagged as auto-filed. Every path ends at EXIT_SUB, which releases the session, the registry key
' and the wait form.
Imports System.IO
Imports Microsoft.Win32
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Redemption


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing COM call skips its assignment and execution
    ''' carries on. The method is stopped by its explicit checks (TypeName = "Nothing", Count &gt;
    ''' 0, empty strings), not by exceptions. Only the note creation and the final mail save switch
    ''' briefly to Errorhandler. MyEntryID must resolve in olapp's session, and the method reports
    ''' problems only through message boxes.
    ''' </summary>
    Public Sub AutomaticCreateNoterdosession(ByVal MyEntryID As String)
        On Error Resume Next
        Dim VeryBigSize As Double = 0
        Dim NewFileName As String = ""
        Dim Filecnt As Double = 0
        Dim OneDriveName As String = ""
        Dim MyWait As frmWait = New frmWait
        Dim SenderEMailAddress As String
        Dim Found As Boolean
        Dim str As String = ""
        Dim flt As String
        Dim items As Outlook.Items
        Dim ProfileFolderPath As String = System.Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"
        Dim ProfileFolder As Outlook.MAPIFolder
        Dim OppFolder As Outlook.MAPIFolder
        Dim AccountContacts As Outlook.MAPIFolder
        Dim myContactsList As Outlook.Items
        Dim AccountContact As Outlook.ContactItem
        Dim MyPostItem As Outlook.PostItem
        Dim rootFolder As Object
        Dim noter As Outlook.Inspector
        Dim MySafeMailItem As Redemption.SafeMailItem
        Dim MyOutlookMailItem As Outlook.MailItem
        Dim MyRDOEmail As Redemption.RDOMail
        Dim myOutlookAttachment As Outlook.Attachment
        Dim myOutlookAttachments As Outlook.Attachments
        Dim MyNoteItem As Object
        Dim NewNote As Redemption.RDOPostItem
        Dim OutlookSubfolder As String
        Dim FilePath As String
        Dim AccountID As String
        Dim SalesOutlookFolder As Outlook.MAPIFolder
        Dim ContactFolder As String
        Dim CustomFolder As String
        Dim SenderName As String
        Dim SortKey As String
        ' Fallback limit in bytes for embedding the whole mail in the note; it is replaced by the
        ' registry value and restored when that value reads as zero.
        Dim LargeAttachmentSizeLimit As Double = 1200000
        Dim rdoAttachments As Redemption.RDOAttachments
        Dim oppsort As Outlook.Items
        Dim myOppFItem As Outlook.PostItem
        Dim myAttachment As Outlook.Attachment
        Dim myAttachments As Object
        Dim RDOEmail As Redemption.RDOMail
        Dim RDOAttach As Redemption.RDOAttachment
        Dim OppEmailSubject As String
        Dim OppCustomField As String
        Dim OppIDLength As Integer
        Dim ContactsFoldername As String
        Dim NoteSubject As String
        Dim FolderItems As Outlook.Items

        Dim ImpSalesOutlook As String = "0"

        Dim MyNewRegkey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key or creates it if missing, so the reads below never fail on a
        ' missing key. A missing value comes back as Nothing, which Convert.ToString turns into
        ' "", so an unset AutoFileEmails does not equal "0" and filing goes ahead.
        MyNewRegkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountsFolderID As String = Convert.ToString(MyNewRegkey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStore As String = Convert.ToString(MyNewRegkey.GetValue("SalesOutlookStoreID"))
        Dim SaveEmail As String = Convert.ToString(MyNewRegkey.GetValue("AutoFileEmails"))
        Dim SaveExchange As String = Convert.ToString(MyNewRegkey.GetValue("SaveExchangeEmail"))
        Dim SavedEMailFolder As String = Convert.ToString(MyNewRegkey.GetValue("SavedEmailFolder"))
        Dim DesktopSearch As String = Convert.ToString(MyNewRegkey.GetValue("EnableDesktopSearch"))

        ' Resolves the mail through the form-level Outlook application olapp; with an unknown
        ' EntryID the variable stays Nothing and the later property reads fail silently.
        MyOutlookMailItem = olapp.Session.GetItemFromID(MyEntryID)
        If WhoAmI = "" Then


            ' WhoAmI is kept on the form, so the UserName registry value is read only on the first
            ' call that finds it empty; it later becomes part of the .eml file name.
            WhoAmI = Convert.ToString(MyNewRegkey.GetValue("UserName"))
        End If



        Dim oSession As Redemption.RDOSession
        Dim MyAddressEntry As Redemption.RDOAddressEntry

        ' The object is created by ProgID but used as a Redemption RDOSession; it supplies the RDO
        ' views of the folder, the mail and the address book, and is logged off in EXIT_SUB.
        oSession = CreateObject("SalesOutlookOMG.RDOSession")
        oSession.Logon()


        SaveEmail = ""
        ' Registry value names are case-insensitive, so this reads the same AutoFileEmails value
        ' as above; "0" is the only value that turns filing off.
        SaveEmail = Convert.ToString(MyNewRegkey.GetValue("AutoFIleEmails"))
        ImpSalesOutlook = Convert.ToDouble(MyNewRegkey.GetValue("SaveAllEmails"))
        Dim SaveEmailOpportunity As String = "0"
        Dim SaveExchangeEmail As String = ""
        SaveExchangeEmail = Convert.ToDouble(MyNewRegkey.GetValue("SaveExchangeEmail"))
        MyNewRegkey.Close()
        ' The second key holds the opportunity-lookup switch and the size limit; the first key's
        ' handle is closed before the variable is reused, and this second handle is the one closed
        ' in EXIT_SUB.
        MyNewRegkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SaveEmailOpportunity = Convert.ToString(MyNewRegkey.GetValue("SaveEmailOpportunity"))

        ' A missing value converts to 0 here, which the attachment branches later replace with
        ' 1200000.
        LargeAttachmentSizeLimit = Convert.ToDouble(MyNewRegkey.GetValue("LargeAttachmentSizeLimit"))
        If SaveEmail = "0" Then
            GoTo EXIT_SUB
        End If
        ' The SafeMailItem wraps the Outlook mail so its properties are read through Redemption;
        ' MyRDOEmail is a second view of the same mail, used only to write the .eml file.
        MySafeMailItem = CreateObject("SalesOutlookOMG.SafeMailItem")

        MySafeMailItem.Item = MyOutlookMailItem
        MyRDOEmail = oSession.GetRDOObjectFromOutlookObject(MyOutlookMailItem)

        ' Personal, private and confidential mail is never filed; after this test the If just
        ' below is always true.
        If MySafeMailItem.Sensitivity <> Outlook.OlSensitivity.olNormal Then
            GoTo EXIT_SUB
        End If
        If MySafeMailItem.Sensitivity = Outlook.OlSensitivity.olNormal Then

            ' The profile folder is located by its stored EntryID and store ID; if either is
            ' missing or stale, nothing is filed.
            ProfileFolder = olapp.Session.GetFolderFromID(AccountsFolderID, SalesOutlookStore)
            If ProfileFolder Is Nothing Then
                GoTo EXIT_SUB
            End If

            ' The mail folder name defaults to "Email" when the setting is empty.
            If SavedEMailFolder = "" Then
                SavedEMailFolder = "Email"
            End If

            ' Under Resume Next a missing subfolder leaves SEmailFolder as Nothing instead of
            ' raising; Err.Clear drops that error so later Err checks start clean.
            Dim SEmailFolder As Outlook.MAPIFolder = ProfileFolder.Folders(SavedEMailFolder)
            Err.Clear()

            ' Falls back to the "Notes" subfolder when the configured one does not exist.
            If TypeName(SEmailFolder) = "Nothing" Then


                SEmailFolder = ProfileFolder.Folders("Notes")
            End If

            ' A folder with no user-defined properties is not set up for these notes, so filing
            ' stops there.
            If SEmailFolder.UserDefinedProperties.Count = 0 Then

                GoTo EXIT_SUB
            End If


            Dim rDOSalesOutlookFolder As Redemption.RDOFolder
            ' Redemption handle to the same folder; new notes are added through it, not through
            ' the Outlook object model.
            rDOSalesOutlookFolder = oSession.GetFolderFromID(SEmailFolder.EntryID, SEmailFolder.StoreID)

            Dim RestrictedNotefolder As Outlook.Items = Nothing
            ' Each note stores the source mail's EntryID in its NoteID property, so any match here
            ' means this mail was already filed and no second note is made.
            RestrictedNotefolder = SEmailFolder.Items.Restrict("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID"" = '" & MySafeMailItem.EntryID & "'")

            If TypeName(RestrictedNotefolder) <> "Nothing" Then
                If RestrictedNotefolder.Count > 0 Then
                    RestrictedNotefolder = Nothing
                    GoTo EXIT_SUB
                End If
            End If

            RestrictedNotefolder = Nothing

            Dim searchstring As String = ""

            ' Only non-SMTP senders go through the contact lookup in this block and need a
            ' matching contact to go on; an SMTP sender falls straight through to
            ' HaveAccountContact and is checked against contacts later, and only if no opportunity
            ' is found.
            If MySafeMailItem.SenderEmailType = "SMTP" Then
                SenderEMailAddress = MySafeMailItem.SenderEmailAddress
            Else
                If MySafeMailItem.SenderEmailType = "EX" Then
                    ' Exchange senders are resolved to their primary SMTP address only when
                    ' SaveExchangeEmail is "1"; otherwise the mail is not filed.
                    If SaveExchange = "1" Then
                        SenderEMailAddress = MySafeMailItem.Sender.GetExchangeUser.PrimarySmtpAddress
                    Else
                        GoTo EXIT_SUB
                    End If
                Else
                    SenderEMailAddress = MySafeMailItem.SenderEmailAddress
                End If
                SenderEMailAddress = SenderEMailAddress

                ' The wait form is shown only on this path; EXIT_SUB hides and disposes it on
                ' every path.
                MyWait.Label1.Text = " Searching for " & MySafeMailItem.SenderName
                MyWait.Label1.Refresh()
                MyWait.Show()
                If SenderEMailAddress = "" Then
                    GoTo EXIT_SUB
                Else
                    SenderEMailAddress = Replace(SenderEMailAddress, "'", "''")
                    ' With desktop search enabled the filter uses the content-indexed
                    ' ci_phrasematch operator; otherwise it uses substring Like matches. Either
                    ' filter is an OR over three contact address properties.
                    If DesktopSearch = "1" Then
                        searchstring = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" ci_phrasematch '" & SenderEMailAddress & "' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" ci_phrasematch '%" & SenderEMailAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" ci_phrasematch '%" & SenderEMailAddress & "%'"

                    Else
                        searchstring = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & SenderEMailAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & SenderEMailAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & SenderEMailAddress & "%'"

                    End If

                    ' Only the first matching contact is kept; on this path it serves only as
                    ' proof that the sender is known.
                    myContactsList = ProfileFolder.Folders("Account Contacts").Items.Restrict(searchstring)

                    If TypeName(myContactsList) = "Nothing" Then
                        GoTo EXIT_SUB
                    Else
                        If myContactsList.Count > 0 Then
                            AccountContact = myContactsList.Item(1)
                            GoTo HaveAccountContact
                        Else
                            GoTo EXIT_SUB
                        End If
                    End If
                End If

            End If

HaveAccountContact:
            ' A mail with an empty To line gets no note.
            If MySafeMailItem.To = "" Then
                MySafeMailItem = Nothing
                noter = Nothing
                GoTo EXIT_SUB
            Else

                If SavedEMailFolder = "" Then
                    SaveEmail = "Email"
                End If

                ' The contact found above is dropped; the opportunity branch reads from the
                ' opportunity item, and the other branch searches for the contact again.
                MyPostItem = Nothing
                AccountContact = Nothing

                Dim myOutlook As Outlook.Application
                Dim OpportunityKey As String
                Dim OppKeyLength As Integer
                Dim OppIDs As Outlook.Items
                Dim OppID As String()
                Dim OpenOpp As String




                Dim MyOppItem As Outlook.PostItem
                Dim ItemInspector As Microsoft.Office.Interop.Outlook.Inspector

                ' A "Drop Downs" item with RecordType 'Opportunity Email' overrides how
                ' opportunity IDs are read from subjects; Find returns Nothing when there is none.
                MyOppItem = ProfileFolder.Folders("Drop Downs").Items.Find("[RecordType] = 'Opportunity Email'")


                If MyOppItem Is Nothing Then

                    ' Defaults: marker "Quote#", opportunity property "Quote Number" with the
                    ' space encoded as %20, and an ID length of 9 characters.
                    OppEmailSubject = "Quote#"
                    OppCustomField = "Quote%20Number"
                    OppIDLength = 9
                Else
                    ' The marker is the settings item's subject, and the opportunity property name
                    ' comes from its "Other" user property.
                    OppEmailSubject = MyOppItem.Subject
                    OppCustomField = MyOppItem.UserProperties.Item("Other").Value

                    ' Spaces in the property name are written as %20 because the name becomes part
                    ' of the DASL property path used in the filter.
                    OppCustomField = Replace(OppCustomField, " ", "%20")

                    ' The ID length is read from the TextBox1 control on the item's custom
                    ' "Description" form page, so opening the item's inspector is part of reading
                    ' the setting.
                    ItemInspector = MyOppItem.GetInspector
                    Dim myForm As Object = ItemInspector.ModifiedFormPages("Description")

                    Dim myFieldControl As Object = myForm.Controls("TextBox1")
                    OppIDLength = myFieldControl.Value

                    myForm = Nothing
                    myFieldControl = Nothing


                End If

                ' Only subjects that contain the marker are searched for an opportunity; otherwise
                ' Found stays False and the contact branch runs.
                If InStr(MySafeMailItem.Subject, OppEmailSubject) > 0 Then
                    ' Takes OppIDLength characters right after the marker. Example: in "RE:
                    ' Quote#123456789 update" the marker starts at 5, so the ID starts at 5 + 6 =
                    ' 11 and yields "123456789".
                    OpportunityKey = Mid(MySafeMailItem.Subject, InStr(MySafeMailItem.Subject, OppEmailSubject) + Len(OppEmailSubject), OppIDLength)


                    Dim mySearchstring As String


                    OppFolder = ProfileFolder.Folders("Opportunities")

                    ' Substring match on the opportunity property in the "Opportunities" folder;
                    ' quotes in the key are doubled as in the sender search.
                    mySearchstring = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & OppCustomField & """ Like '%" & Replace(OpportunityKey, "'", "''") & "%')"

                    FolderItems = OppFolder.Items.Restrict(mySearchstring)
                    ' An empty key would match every opportunity with Like '%%', so it is
                    ' excluded; the first matching opportunity is used.
                    If TypeName(FolderItems) <> "Nothing" AndAlso OpportunityKey <> "" AndAlso FolderItems.Count > 0 Then
                        Found = True
                        myOppFItem = FolderItems(1)
                    End If

                    OppFolder = Nothing
                    FolderItems = Nothing

                End If


                If Found = True Then
                    ' Creating the note is the one step whose failure jumps to Errorhandler, which
                    ' shows the error and exits; the property copies after it go back to Resume
                    ' Next so a missing property is skipped.
                    On Error GoTo Errorhandler

                    NewNote = rDOSalesOutlookFolder.Items.Add("IPM.Post.Note")
                    NewNote.UserProperties.AddDefaultFormProperties()

                    On Error Resume Next
                    NewNote.UserProperties.Item("AccountID").Value = myOppFItem.UserProperties.Item("AccountID").Value

                    AccountID = myOppFItem.UserProperties.Item("AccountID").Value

                    NewNote.UserProperties.Item("ContactID").Value = myOppFItem.UserProperties.Item("ContactID").Value
                    ' The NS* text properties are added before their values are copied, as they
                    ' may not come with the form's default properties.
                    NewNote.UserProperties.Add("NSContactID", Redemption.rdoUserPropertyType.olText)
                    NewNote.UserProperties.Add("NSAccountID", Redemption.rdoUserPropertyType.olText)
                    NewNote.UserProperties.Add("NSNoteID", Redemption.rdoUserPropertyType.olText)
                    NewNote.UserProperties.Item("NSAccountID").Value = myOppFItem.UserProperties.Item("NSAccountID").Value
                    NewNote.UserProperties.Item("NSContactID").Value = myOppFItem.UserProperties.Item("NSContactID").Value
                    NewNote.UserProperties.Item("NSOppID").Value = myOppFItem.UserProperties.Item("NSOppID").Value

                    NewNote.UserProperties.Item("Account Manager").Value = myOppFItem.UserProperties.Item("Account Manager").Value
                    NewNote.UserProperties.Item("Alignment").Value = myOppFItem.UserProperties.Item("Alignment").Value

                    NewNote.UserProperties.Item("Type").Value = "Email (Received)"
                    ' Storing the mail's EntryID as NoteID is what the duplicate check at the
                    ' start of this method looks for.
                    NewNote.UserProperties.Item("NoteID").Value = MySafeMailItem.EntryID

                    NewNote.UserProperties.Item("Creator").Value = GetUserName()
                    NewNote.UserProperties.Item("Last Changed By").Value = GetUserName()

                    ' Received and sent times are the filing time, and the sender is the current
                    ' Outlook user resolved through the Redemption address book, not the mail's
                    ' sender.
                    NewNote.ReceivedTime = Now

                    MyAddressEntry = oSession.AddressBook.GetAddressEntryFromID(olapp.Application.Session.CurrentUser.EntryID)
                    NewNote.SentOn = Now
                    NewNote.SentOnBehalfOf = MyAddressEntry
                    NewNote.Sender = MyAddressEntry
                    NewNote.SenderName = MyAddressEntry.Name
                    ' The note body is HTML. Plain-text mail bodies are copied after two blank lines.
                    NewNote.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                    NewNote.Subject = MySafeMailItem.Subject

                    If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                        NewNote.HTMLBody = MySafeMailItem.HTMLBody
                    Else

                        ' The two line breaks put the plain-text body below a blank gap in the
                        ' note.
                        NewNote.Body = vbCrLf + vbCrLf + MySafeMailItem.Body
                    End If

                    ' These copies run after the body is set and repeat some earlier ones;
                    ' together they give the note the opportunity's account, contact, team and
                    ' opportunity fields.
                    NewNote.UserProperties.Item("Account Manager").Value = myOppFItem.UserProperties.Item("Account Manager").Value
                    NewNote.UserProperties.Item("Team").Value = myOppFItem.UserProperties.Item("Team").Value
                    NewNote.UserProperties.Item("Account Name").Value = myOppFItem.UserProperties.Item("Account Name").Value
                    NewNote.UserProperties.Item("Contact Name").Value = myOppFItem.UserProperties.Item("Contact Name").Value
                    NewNote.UserProperties.Item("AccountID").Value = myOppFItem.UserProperties.Item("AccountID").Value
                    NewNote.UserProperties.Item("ContactID").Value = myOppFItem.UserProperties.Item("ContactID").Value
                    NewNote.UserProperties.Item("OppID").Value = myOppFItem.UserProperties.Item("OppID").Value
                    NewNote.UserProperties.Item("Opportunity Name").Value = myOppFItem.UserProperties.Item("Opportunity Name").Value

                    ' The second assignment wins, so Activity Date ends up as the mail's sent
                    ' time.
                    NewNote.UserProperties.Item("Activity Date").Value = Now
                    NewNote.UserProperties.Item("Activity Date").Value = MySafeMailItem.SentOn
                    NewNote.UserProperties.Item("Original Sender").Value = MySafeMailItem.SenderName
                    NewNote.UserProperties.Item("Original Sent Time").Value = MySafeMailItem.SentOn

                    ' First save, only when the note has an opportunity ID; a failing save is
                    ' reported and the method carries on with the file step.
                    Err.Clear()
                    If NewNote.UserProperties.Item("OppID").Value <> "" Then

                        NewNote.Save()
                    End If

                    If Err.Number > 0 Then
                        MsgBox("Note not saved " & Err.Description)
                    End If
                    ' OneDrivePath is a form-level field; it is reloaded on each call and becomes
                    ' empty when the registry value is missing.
                    OneDrivePath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\Outlook\\Options\\SalesOutlook", "OneDrivepath", "")
                    OutlookSubfolder = ""
                    OutlookSubfolder = Trim(NewNote.UserProperties.Item("Account Name").Value)
                    ' The folder name is the account name, or the contact name when there is no
                    ' account; with neither, the note is not saved again and the mail is not
                    ' flagged.
                    If OutlookSubfolder = "" Then
                        OutlookSubfolder = Trim(NewNote.UserProperties.Item("Contact Name").Value)
                    End If
                    If OutlookSubfolder = "" Then
                        GoTo SkipOne
                    End If
                    ' Characters that are not allowed or are awkward in Windows paths are replaced
                    ' with spaces.
                    OutlookSubfolder = Replace(OutlookSubfolder, "'", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ":", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "\", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "/", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "'", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ",", " ")
                    ' A single pass, so a run of three spaces becomes two; spaces created by later
                    ' replacements stay as they are.
                    OutlookSubfolder = Replace(OutlookSubfolder, "  ", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "?", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "&", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "*", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, vbCrLf, " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, vbTab, " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "#", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "!", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "+", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "|", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "=", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "$", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "@", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ">", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "<", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "`", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, """", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "%", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "~", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "(", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ")", " ")

                    OutlookSubfolder = Trim(OutlookSubfolder)
                    ' The surrounding backslashes let the name be appended to the base path and
                    ' later stored as the note's relative file path.
                    OutlookSubfolder = "\" & OutlookSubfolder & "\"

                    ' With no base path configured, OneDrivePath stays empty. The directory and
                    ' file-count calls then fail and are skipped, and the note gets the embedded
                    ' mail instead.
                    If OneDrivePath <> "" Then
                        OneDrivePath = OneDrivePath + OutlookSubfolder
                    End If

                    If System.IO.Directory.Exists(OneDrivePath) = False Then
                        System.IO.Directory.CreateDirectory(OneDrivePath)
                    End If
                    Filecnt = Directory.GetFiles(OneDrivePath, "*.eml").Count
                    ' A folder holding more than 49990 .eml files is not used; the note then falls
                    ' back to embedding the mail.
                    If Filecnt > 49990 Then
                        OneDrivePath = ""
                    End If

                    If OneDrivePath <> "" Then

                        ' Name pattern: account, "-Received-", opportunity name, subject, user and
                        ' sent time; the time's colons and separators are replaced below.
                        NewFileName = Trim(NewNote.UserProperties.Item("Account Name").Value) & "-Received-" & NewNote.UserProperties.Item("Opportunity Name").Value & "-" & NewNote.Subject & "-" & WhoAmI & "-" & MySafeMailItem.SentOn

                        NewFileName = Replace(NewFileName, ":", " ")

                        NewFileName = Replace(NewFileName, "\", " ")
                        NewFileName = Replace(NewFileName, "/", " ")
                        NewFileName = Replace(NewFileName, "'", " ")
                        NewFileName = Replace(NewFileName, ",", " ")
                        ' Dots are replaced so that only the ".eml" added on save reads as an
                        ' extension.
                        NewFileName = Replace(NewFileName, ".", " ")
                        NewFileName = Replace(NewFileName, "  ", " ")
                        NewFileName = Replace(NewFileName, "?", " ")
                        NewFileName = Replace(NewFileName, "&", " ")
                        NewFileName = Replace(NewFileName, "*", " ")
                        NewFileName = Replace(NewFileName, vbCrLf, " ")
                        NewFileName = Replace(NewFileName, vbTab, " ")
                        NewFileName = Replace(NewFileName, "#", " ")
                        NewFileName = Replace(NewFileName, "!", " ")
                        NewFileName = Replace(NewFileName, "+", " ")
                        NewFileName = Replace(NewFileName, "|", " ")
                        NewFileName = Replace(NewFileName, "=", " ")
                        NewFileName = Replace(NewFileName, "$", " ")
                        NewFileName = Replace(NewFileName, "@", " ")

                        NewFileName = Replace(NewFileName, "`", " ")
                        NewFileName = Replace(NewFileName, """", " ")
                        NewFileName = Replace(NewFileName, "~", " ")
                        NewFileName = Replace(NewFileName, "'", " ")
                        NewFileName = Replace(NewFileName, "%", " ")
                        NewFileName = Replace(NewFileName, ">", " ")
                        NewFileName = Replace(NewFileName, "<", " ")
                        NewFileName = Trim(NewFileName)

                        ' Cuts the name so that path plus name is at most 250 characters before
                        ' ".eml". Example: a 60-character path and a 210-character name give 270,
                        ' so 20 characters are removed, leaving 190.
                        If Len(OneDrivePath & NewFileName) >= 250 Then
                            Dim diffLen As Short = Len(OneDrivePath & NewFileName) - 250
                            NewFileName = Mid(NewFileName, 1, Len(NewFileName) - diffLen)

                        End If


                        ' Writes the whole mail in RFC 822 format through the Redemption view of
                        ' the mail.
                        MyRDOEmail.SaveAs(OneDrivePath & NewFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                        ' The OneDriveAttachment property records the file's path relative to the
                        ' base folder, e.g. "\Account\name.eml".
                        NewNote.UserProperties.Add("OneDriveAttachment", Redemption.rdoUserPropertyType.olText)

                        ' Replaces the note body set earlier with a header giving the attachment
                        ' count and the mail size, followed by the original body.
                        If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                            NewNote.HTMLBody = "Attachments " & MySafeMailItem.Attachments.Count & "<BR>File Size " & MySafeMailItem.Size & "<BR>" & MySafeMailItem.HTMLBody
                        Else
                            NewNote.Body = "Attachments " & MySafeMailItem.Attachments.Count & vbCrLf & "File Size " & MySafeMailItem.Size & vbCrLf & vbCrLf & MySafeMailItem.Body
                        End If
                        NewNote.UserProperties.Item("OneDriveAttachment").Value = OutlookSubfolder & NewFileName & ".eml"


                    Else
                        ' Zero means no limit was configured, so the 1200000-byte default is used.
                        If LargeAttachmentSizeLimit = 0 Then
                            LargeAttachmentSizeLimit = 1200000
                        End If
                        ' Small mails are embedded whole, with the subject as the attachment's
                        ' display name; larger ones only have their attachment names listed in the
                        ' body.
                        If MySafeMailItem.Size < LargeAttachmentSizeLimit Then
                            NewNote.Attachments.Add(MySafeMailItem, , , MySafeMailItem.Subject)
                        Else

                            myOutlookAttachments = MySafeMailItem.Attachments


                            For Each myOutlookAttachment In myOutlookAttachments

                                ' Only attachments over 10000 bytes are listed. Each name is put
                                ' in front of the body, so attachments A then B appear as
                                ' "B<BR>A<BR>" followed by the body.
                                If myOutlookAttachment.Size > 10000 Then
                                    NewNote.HTMLBody = myOutlookAttachment.FileName + "<BR>" + NewNote.HTMLBody
                                End If

                            Next
                            myOutlookAttachments = Nothing
                            Err.Clear()
                        End If
                        Err.Clear()

                    End If
                    ' Second save, made when the note has a ContactID, so the file path or the
                    ' embedded mail is kept.
                    If NewNote.UserProperties.Item("ContactID").Value <> "" Then

                        NewNote.Save()
                    End If

                    ' An unflagged mail is marked complete; an existing flag is kept as it is.
                    If MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                        MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    End If

                    ' Both fields are set to the same marker, so the mail can be recognised as
                    ' auto-filed.
                    MySafeMailItem.FlagRequest = "SO Auto Filed"
                    MySafeMailItem.BillingInformation = "SO Auto Filed"
                    MySafeMailItem.Save()
                    If Err.Number > 0 Then
                        MsgBox("Note was not saved " & Err.Description)
                        GoTo EXIT_SUB
                    End If

                    GoTo EXIT_SUB
                Else

                    ' Without an "Account Contacts" folder there is nothing to file against.
                    AccountContacts = ProfileFolder.Folders("Account Contacts")
                    If TypeName(AccountContacts) = "Nothing" Then
                        GoTo EXIT_SUB
                    End If
                    ' The sender is resolved again here because an SMTP sender reached
                    ' HaveAccountContact without any lookup.
                    If MySafeMailItem.SenderEmailType = "EX" Then
                        If SaveExchange = "1" Then
                            SenderEMailAddress = MySafeMailItem.Sender.GetExchangeUser.PrimarySmtpAddress
                        Else
                            GoTo EXIT_SUB
                        End If
                    Else
                        SenderEMailAddress = MySafeMailItem.SenderEmailAddress
                    End If
                    SenderEMailAddress = SenderEMailAddress



                    If SenderEMailAddress = "" Then
                        GoTo EXIT_SUB
                    Else
                        SenderEMailAddress = Replace(SenderEMailAddress, "'", "''")

                        ' Always a Like substring match, whatever the desktop search setting.
                        searchstring = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & SenderEMailAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & SenderEMailAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & SenderEMailAddress & "%'"

                        myContactsList = ProfileFolder.Folders("Account Contacts").Items.Restrict(searchstring)


                        If TypeName(myContactsList) = "Nothing" Then
                            GoTo EXIT_SUB
                        Else
                            ' The first matching contact supplies the fields for the note.
                            If myContactsList.Count > 0 Then
                                AccountContact = myContactsList.Item(1)
                                GoTo HaveMeContact
                            Else
                                GoTo EXIT_SUB
                            End If
                        End If

                    End If

HaveMeContact:
                    ' Found is reset here, so opportunity data on this path comes only from the
                    ' SaveEmailOpportunity lookup below.
                    Found = False

                    If TypeName(AccountContact) = "Nothing" Then
                        If Found = True Then
                        Else
                            GoTo EXIT_SUB
                        End If
                    End If

                    Dim DoNotAutoFile As Boolean = False
                    ' A contact marked "Do Not Autofile" stops filing for all of that contact's
                    ' mail.
                    DoNotAutoFile = AccountContact.UserProperties.Item("Do Not Autofile").Value
                    If DoNotAutoFile Then
                        GoTo EXIT_SUB
                    End If

                    Dim ContactPrivate As Boolean = False
                    ContactPrivate = AccountContact.UserProperties.Item("Private Folder").Value

                    ' A contact with its own private folder gets the note there. The folder comes
                    ' from its stored entry and store IDs, with "Notes" as the fallback, and the
                    ' Redemption handle is fetched again to match.
                    If ContactPrivate = True Then
                        SEmailFolder = Nothing
                        SEmailFolder = olapp.Session.GetFolderFromID(AccountContact.UserProperties.Item("PrivateEntryID").Value, AccountContact.UserProperties.Item("PrivateStoreID").Value)
                        If TypeName(SEmailFolder) = "Nothing" Then

                            SEmailFolder = ProfileFolder.Folders("Notes")
                        End If
                        rDOSalesOutlookFolder = oSession.GetFolderFromID(SEmailFolder.EntryID, SEmailFolder.StoreID)

                    End If


                    Dim SaveOppID As String
                    Dim OppName As String

                    ' When enabled, the note is linked to the contact's newest opportunity;
                    ' otherwise OppID and Opportunity Name stay empty.
                    If SaveEmailOpportunity = "1" Then

                        SaveOppID = ""
                        OppName = ""

                        rootFolder = ProfileFolder.Folders("Opportunities")

                        ' Selects the opportunities whose ContactID equals this contact's.
                        items = rootFolder.Items.Restrict("[ContactID] = '" & AccountContact.UserProperties.Item("ContactID").Value & "'")
                        ' Sorting by ReceivedTime in descending order puts the newest opportunity
                        ' first.
                        items.Sort("[ReceivedTime]", True)
                        ' rootFolder is reused to hold that item. With no match, the item and
                        ' property reads fail under Resume Next and SaveOppID and OppName stay
                        ' empty.
                        rootFolder = items.Item(1)
                        If TypeName(rootFolder) = "Nothing" Then
                        Else
                            SaveOppID = rootFolder.UserProperties.Item("OppID").Value
                            OppName = rootFolder.UserProperties.Item("Opportunity Name").Value
                        End If

                        items = Nothing
                        rootFolder = Nothing

                    End If

                    On Error GoTo Errorhandler

                    ' This note goes into the contact's private folder when it has one, else the
                    ' same e-mail folder as in the opportunity branch.
                    NewNote = rDOSalesOutlookFolder.Items.Add("IPM.Post.Note")
                    ' Creating the note runs under Errorhandler as in the other branch, and the
                    ' field copies after it under Resume Next.
                    NewNote.UserProperties.AddDefaultFormProperties()

                    On Error Resume Next

                    NewNote.UserProperties.Item("AccountID").Value = AccountContact.UserProperties.Item("AccountID").Value

                    AccountID = AccountContact.UserProperties.Item("AccountID").Value
                    NewNote.UserProperties.Item("ContactID").Value = AccountContact.UserProperties.Item("ContactID").Value
                    NewNote.UserProperties.Item("Account Manager").Value = AccountContact.UserProperties.Item("Account Manager").Value
                    NewNote.UserProperties.Item("Team").Value = AccountContact.UserProperties.Item("Team").Value
                    NewNote.UserProperties.Item("Alignment").Value = AccountContact.UserProperties.Item("Alignment").Value
                    ' Account and contact names come from the contact's company and full name, not
                    ' from user properties.
                    NewNote.UserProperties.Item("Account Name").Value = AccountContact.CompanyName
                    NewNote.UserProperties.Item("Contact Name").Value = AccountContact.FullName
                    NewNote.UserProperties.Item("Type").Value = "Email (Received)"
                    NewNote.UserProperties.Item("NoteID").Value = MySafeMailItem.EntryID
                    NewNote.UserProperties.Add("NSContactID", Redemption.rdoUserPropertyType.olText)
                    NewNote.UserProperties.Add("NSAccountID", Redemption.rdoUserPropertyType.olText)
                    NewNote.UserProperties.Add("NSNoteID", Redemption.rdoUserPropertyType.olText)
                    NewNote.UserProperties.Item("NSAccountID").Value = AccountContact.UserProperties.Item("NSAccountID").Value
                    NewNote.UserProperties.Item("NSContactID").Value = AccountContact.UserProperties.Item("NSContactID").Value
                    NewNote.UserProperties.Item("Last Changed By").Value = GetUserName()
                    ' Empty strings here when the opportunity lookup is off or found nothing.
                    NewNote.UserProperties.Item("Opportunity Name").Value = OppName
                    NewNote.UserProperties.Item("OppID").Value = SaveOppID

                    ' Same sender and time handling as in the opportunity branch: the current
                    ' user, stamped with the filing time.
                    NewNote.ReceivedTime = Now

                    MyAddressEntry = oSession.AddressBook.GetAddressEntryFromID(olapp.Application.Session.CurrentUser.EntryID)
                    NewNote.SentOn = Now
                    NewNote.SentOnBehalfOf = MyAddressEntry
                    NewNote.Sender = MyAddressEntry
                    NewNote.SenderName = MyAddressEntry.Name
                    NewNote.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                    NewNote.Subject = MySafeMailItem.Subject
                    If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                        NewNote.HTMLBody = MySafeMailItem.HTMLBody
                    Else

                        NewNote.Body = vbCrLf + vbCrLf + MySafeMailItem.Body
                    End If

                    If Found = True Then
                        NewNote.UserProperties.Item("Account Manager").Value = myOppFItem.UserProperties.Item("Account Manager").Value
                        NewNote.UserProperties.Item("Team").Value = myOppFItem.UserProperties.Item("Team").Value
                        NewNote.UserProperties.Item("Account Name").Value = myOppFItem.UserProperties.Item("Account Name").Value
                        NewNote.UserProperties.Item("Contact Name").Value = myOppFItem.UserProperties.Item("Contact Name").Value
                        NewNote.UserProperties.Item("AccountID").Value = myOppFItem.UserProperties.Item("AccountID").Value
                        NewNote.UserProperties.Item("ContactID").Value = myOppFItem.UserProperties.Item("ContactID").Value
                        NewNote.UserProperties.Item("OppID").Value = myOppFItem.UserProperties.Item("OppID").Value
                        NewNote.UserProperties.Item("Opportunity Name").Value = myOppFItem.UserProperties.Item("Opportunity Name").Value
                        NewNote.UserProperties.Item("NSAccountID").Value = myOppFItem.UserProperties.Item("NSAccountID").Value
                        NewNote.UserProperties.Item("NSContactID").Value = myOppFItem.UserProperties.Item("NSContactID").Value
                        NewNote.UserProperties.Item("NSOppID").Value = myOppFItem.UserProperties.Item("NSOppID").Value
                    End If
                    NewNote.UserProperties.Item("Activity Date").Value = Now
                    NewNote.UserProperties.Item("Activity Date").Value = MySafeMailItem.SentOn
                    NewNote.UserProperties.Item("Original Sender").Value = MySafeMailItem.SenderName
                    NewNote.UserProperties.Item("Original Sent Time").Value = MySafeMailItem.SentOn
                    Err.Clear()

                    If Err.Number > 0 Then
                        MsgBox("Note was not saved " & Err.Description)
                    End If
                    ' Builds the target folder name as in the opportunity branch, except that an
                    ' empty account and contact name does not skip the file step.
                    OneDrivePath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\Outlook\\Options\\SalesOutlook", "OneDrivepath", "")
                    OutlookSubfolder = ""
                    OutlookSubfolder = Trim(NewNote.UserProperties.Item("Account Name").Value)
                    If OutlookSubfolder = "" Then
                        OutlookSubfolder = Trim(NewNote.UserProperties.Item("Contact Name").Value)
                    End If
                    OutlookSubfolder = Replace(OutlookSubfolder, "'", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ":", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "\", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "/", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "'", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ",", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "  ", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "?", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "&", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "*", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, vbCrLf, " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, vbTab, " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "#", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "!", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "+", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "|", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "=", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "$", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "@", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ">", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "<", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "`", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, """", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "%", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "~", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, "(", " ")
                    OutlookSubfolder = Replace(OutlookSubfolder, ")", " ")

                    OutlookSubfolder = Trim(OutlookSubfolder)
                    OutlookSubfolder = "\" & OutlookSubfolder & "\"

                    If OneDrivePath <> "" Then
                        OneDrivePath = OneDrivePath + OutlookSubfolder
                    End If

                    If System.IO.Directory.Exists(OneDrivePath) = False Then
                        System.IO.Directory.CreateDirectory(OneDrivePath)
                    End If
                    Filecnt = Directory.GetFiles(OneDrivePath, "*.eml").Count
                    If Filecnt > 49990 Then
                        OneDrivePath = ""
                    End If

                    If OneDrivePath <> "" Then

                        ' Uses the contact name where the opportunity branch uses the opportunity
                        ' name; the sanitising and 250-character cut follow the same rules.
                        NewFileName = Trim(NewNote.UserProperties.Item("Account Name").Value) & "-Received-" & NewNote.UserProperties.Item("Contact Name").Value & "-" & NewNote.Subject & "-" & WhoAmI & "-" & MySafeMailItem.SentOn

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
                        NewFileName = Replace(NewFileName, vbTab, " ")
                        NewFileName = Replace(NewFileName, "#", " ")
                        NewFileName = Replace(NewFileName, "!", " ")
                        NewFileName = Replace(NewFileName, "+", " ")
                        NewFileName = Replace(NewFileName, "|", " ")
                        NewFileName = Replace(NewFileName, "=", " ")
                        NewFileName = Replace(NewFileName, "$", " ")
                        NewFileName = Replace(NewFileName, "@", " ")

                        NewFileName = Replace(NewFileName, "`", " ")
                        NewFileName = Replace(NewFileName, """", " ")
                        NewFileName = Replace(NewFileName, "~", " ")
                        NewFileName = Replace(NewFileName, "'", " ")
                        NewFileName = Replace(NewFileName, ":", " ")
                        NewFileName = Replace(NewFileName, "%", " ")
                        NewFileName = Replace(NewFileName, ">", " ")
                        NewFileName = Replace(NewFileName, "<", " ")
                        NewFileName = Trim(NewFileName)

                        ' Same cut as above: a 60-character path and a 200-character name give
                        ' 260, so the name is cut to 190.
                        If Len(OneDrivePath & NewFileName) >= 250 Then
                            Dim diffLen As Short = Len(OneDrivePath & NewFileName) - 250
                            NewFileName = Mid(NewFileName, 1, Len(NewFileName) - diffLen)

                        End If

                        Err.Clear()

                        ' Writes the .eml file and records its relative path in OneDriveAttachment
                        ' before the body is rebuilt.
                        MyRDOEmail.SaveAs(OneDrivePath & NewFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                        NewNote.UserProperties.Add("OneDriveAttachment", Redemption.rdoUserPropertyType.olText)
                        NewNote.UserProperties.Add("OneDriveAttachment", Redemption.rdoUserPropertyType.olText, False)
                        NewNote.UserProperties.Item("OneDriveAttachment").Value = OutlookSubfolder & NewFileName & ".eml"
                        ' Same header of attachment count and mail size, in front of the original
                        ' body.
                        If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                            NewNote.HTMLBody = "Attachments " & MySafeMailItem.Attachments.Count & "<BR>File Size " & MySafeMailItem.Size & "<BR>" & MySafeMailItem.HTMLBody
                        Else

                            NewNote.Body = "Attachments " & MySafeMailItem.Attachments.Count & vbCrLf & "File Size " & MySafeMailItem.Size & vbCrLf & vbCrLf & MySafeMailItem.Body
                        End If
                    Else
                        If LargeAttachmentSizeLimit = 0 Then
                            LargeAttachmentSizeLimit = 1200000
                        End If
                        ' Same 1200000-byte default, but here attachments over 1000 bytes are
                        ' listed.
                        If MySafeMailItem.Size < LargeAttachmentSizeLimit Then
                            NewNote.Attachments.Add(MySafeMailItem, , , MySafeMailItem.Subject)
                        Else

                            myOutlookAttachments = MySafeMailItem.Attachments

                            For Each myOutlookAttachment In myOutlookAttachments
                                ' Each listed name is put in front of the body, so the names come
                                ' out in reverse order.
                                If myOutlookAttachment.Size > 1000 Then
                                    NewNote.HTMLBody = myOutlookAttachment.FileName + "<BR>" + NewNote.HTMLBody
                                End If
                            Next
                            Err.Clear()
                            myOutlookAttachments = Nothing

                        End If
                    End If

                    Err.Clear()
                    ' The note is saved only when the contact has a ContactID; the mail is then
                    ' flagged and saved unless the note save failed.
                    If NewNote.UserProperties.Item("ContactID").Value <> "" Then

                        NewNote.Save()
                    End If
                    If Err.Number > 0 Then
                        MsgBox("Note was not saved " & Err.Description)
                        GoTo EXIT_SUB
                    End If
                    Err.Clear()
                    ' Only an unflagged mail is changed; an existing flag is kept.
                    If MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                        MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    End If

                    If MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                        MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    End If

                    ' Same auto-filed marker as in the opportunity branch.
                    MySafeMailItem.FlagRequest = "SO Auto Filed"
                    MySafeMailItem.BillingInformation = "SO Auto Filed"
                    Err.Clear()
                    ' A failure saving the mail goes to Errorhandler, which shows the error number
                    ' and description and then cleans up.
                    On Error GoTo Errorhandler
                    MySafeMailItem.Save()

                    On Error Resume Next

                    If Err.Number > 0 Then
                        MsgBox("The note was not saved. " + Err.Description, MsgBoxStyle.Critical, "SalesOutlook Create Note")

                    End If


                End If
SkipOne:
                AccountContact = Nothing
            End If
        End If

' The single exit point; every GoTo EXIT_SUB, including the one from Errorhandler, runs this
' cleanup.
EXIT_SUB:
        MyNewRegkey.Close()
        ' Logs off the Redemption session created for this call; each call creates and ends its
        ' own session.
        oSession.Logoff()
        oSession = Nothing
        MySafeMailItem = Nothing
        MyNoteItem = Nothing
        NewNote = Nothing

        AccountContact = Nothing
        myContactsList = Nothing
        MyPostItem = Nothing
        AccountContacts = Nothing
        ProfileFolder = Nothing
        rootFolder = Nothing
        OppFolder = Nothing
        myOppFItem = Nothing
        FolderItems = Nothing
        ' The wait form is created new for each call, so it is disposed here even on paths where
        ' it was never shown.
        MyWait.Hide()
        MyWait.Close()
        MyWait.Dispose()
        Exit Sub

' Reached only from the On Error GoTo sections. The handler is still active when it jumps to
' EXIT_SUB, so an error during that cleanup goes to the caller instead of being skipped.
Errorhandler:
        MsgBox(Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "SalesOutlook")
        GoTo EXIT_SUB

    End Sub

End Class
