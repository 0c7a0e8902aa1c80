' Files one received Outlook mail, given by its entry ID, as a post note in the CRM folders,
' linked either to an opportunity or to the sender's account contact. Settings come from two
' registry keys. The mail is opened through Outlook and read through a Redemption SafeMailItem,
' while the note is created through a separate RDO session on the same target folder. The routine
' is a chain of gates: auto-filing on, normal sensitivity, profile and save folder present, not
' already filed, sender and recipients present. Each failing gate releases everything and exits.
' After the gates, an opportunity number in the subject picks the branch, the mail is stored as an
' .eml file or embedded in the note, and the original mail is flagged as filed.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.ComponentModel
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports vb = Microsoft.VisualBasic
Imports Redemption

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' MyEntryID must be an entry ID the current Outlook session can open. The method returns
    ''' nothing and reports problems only through message boxes. It uses the shared form fields
    ''' olapp, WhoAmI and OneDrivePath, and can change the last two.
    ''' </summary>
    Sub AutomaticCreateNote(ByVal MyEntryID As String)
        Dim Oppid As String
        Dim OppName As String
        ' From here on, any runtime error is skipped and execution goes on at the next statement.
        ' A missing folder, property or registry value therefore shows up only as Nothing, an
        ' empty string or zero, and Err is cleared before each Err.Number check. Error_Handler is
        ' switched on only around the two Items.Add calls and the final save of the mail.
        On Error Resume Next
        Dim NewSize As Double = 0
        Dim cFileName As String = ""
        Dim Filecnt As Double = 0
        Dim OldOneDrivePath As String = ""
        ' Wait form shown while the sender is searched. Each exit path hides, closes and disposes
        ' it.
        Dim f As New frmWait
        Dim sEmail As String
        Dim bError As Boolean
        Dim DoDupTitle As String
        Dim DoDupTitleLength As String
        Dim DupEmail As Boolean
        Dim MyItem As Object
        Dim MyItem1 As Object
        Dim custFilter As String = ""
        Dim MyItems As Outlook.Items
        Dim MyItems1 As Object
        Dim ObjectExists As Object
        Dim SODBPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim oSenderName, AccountID, oContactsFolder, oPrivateFolder, oFolder1 As String
        Dim SOFolder As Outlook.MAPIFolder
        Dim nFolder As Outlook.MAPIFolder
        Dim models As Outlook.Items
        Dim s As Outlook.ContactItem
        Dim oItem As Outlook.PostItem
        Dim olObj As Object
        Dim insp As Outlook.Inspector
        Dim mymail As Redemption.SafeMailItem
        Dim objView As Object
        Dim newNote As Redemption.RDOPostItem
        Dim att As Outlook.Attachments
        Dim oAttchmnt As Outlook.Attachment
        Dim AccountProfileFolder, sFolder, mystoreid, SaveAllEmails, SaveExchangeEmail, myemailfolder As String
        ' Size in bytes below which the whole mail is embedded in the note. It is overwritten from
        ' the registry further down.
        Dim LargeAttachmentSizeLimit As Double = 1200000
        Dim DupSearch As Outlook.MAPIFolder
        Dim sFilter2 As String
        Dim NoteExists As Boolean
        Dim NoteExistsItem As Outlook.PostItem
        Dim DescPane As Object
        Dim OppBox As Object
        Dim mAFrom As String
        Dim mbFrom As String
        Dim ExchangeSender As String
        Dim enableDesktopSearch As String
        Dim rdoCurrentUser As Redemption.RDOAddressEntry
        ' CreateSubKey opens the key and creates it when absent, so the reads below do not fail on
        ' a missing key. An absent value comes back as Nothing, which Convert.ToString turns into
        ' an empty string.
        Dim appReg As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        AccountProfileFolder = Convert.ToString(appReg.GetValue("AccountProfileFolderID"))
        mystoreid = Convert.ToString(appReg.GetValue("SalesOutlookStoreID"))
        SaveAllEmails = Convert.ToString(appReg.GetValue("AutoFileEmails"))
        SaveExchangeEmail = Convert.ToString(appReg.GetValue("SaveExchangeEmail"))
        myemailfolder = Convert.ToString(appReg.GetValue("SavedEmailFolder"))
        enableDesktopSearch = Convert.ToString(appReg.GetValue("EnableDesktopSearch"))
        ' The Outlook mail to file. Nearly all later reads go through the SafeMailItem wrapper
        ' built from it.
        Dim email As Outlook.MailItem = olapp.Session.GetItemFromID(MyEntryID)
        ' WhoAmI becomes part of the .eml file name. The registry value is used only when the
        ' field is still empty.
        If WhoAmI = "" Then WhoAmI = Convert.ToString(appReg.GetValue("UserName"))
        ' Separate RDO session used to open the target folder and create the note. Each exit path
        ' below logs it off before leaving.
        Dim objRDOSession As Redemption.RDOSession = CreateObject("SalesOutlookOMG.RDOSession")
        objRDOSession.Logon(, , , True, , True)
        Dim aCreateNote As String = ""
        aCreateNote = Convert.ToString(appReg.GetValue("AutoFileEmails"))
        SaveAllEmails = Convert.ToDouble(appReg.GetValue("SaveAllEmails"))
        Dim SaveEmailOpp As String = "0"
        Dim dontallow As String = ""
        dontallow = Convert.ToDouble(appReg.GetValue("SaveExchangeEmail"))
        ' The last two settings are read from a different key than the ones above.
        appReg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        SaveEmailOpp = Convert.ToString(appReg.GetValue("SaveEmailOpportunity"))
        ' A missing value converts to 0, and both filing branches later replace 0 with the
        ' 1200000-byte default.
        LargeAttachmentSizeLimit = Convert.ToDouble(appReg.GetValue("LargeAttachmentSizeLimit"))
        ' Only an explicit "0" turns auto-filing off. A missing value reads as "" and filing goes
        ' ahead.
        If aCreateNote = "0" Then
            GoTo NoteExists
        End If
        ' The wrapper supplies every mail property used below, including the EntryID written to
        ' NoteID and checked by the duplicate guard.
        Dim MySafeMailItem As Redemption.SafeMailItem = CreateObject("SalesOutlookOMG.SafeMailItem")
        MySafeMailItem.Item = email
        ' Mail marked personal, private or confidential is never filed. The run ends after the
        ' usual release of objects and the wait form.
        If MySafeMailItem.Sensitivity <> Outlook.OlSensitivity.olNormal Then
            objRDOSession.Logoff()
            objRDOSession = Nothing
            MySafeMailItem = Nothing
            objView = Nothing
            newNote = Nothing
            att = Nothing
            oItem = Nothing
            s = Nothing
            models = Nothing
            SOFolder = Nothing
            nFolder = Nothing
            olObj = Nothing
            DupSearch = Nothing
            insp = Nothing
            DescPane = Nothing
            OppBox = Nothing
            f.Hide()
            f.Close()
            f.Dispose()
            Exit Sub
        End If
        ' Always true here, because every other sensitivity exited above. All the filing work runs
        ' inside this block.
        If MySafeMailItem.Sensitivity = Outlook.OlSensitivity.olNormal Then
            ' Root of the CRM folders, found from the stored folder and store IDs. Its subfolders
            ' Email or Notes, Account Contacts, Drop Downs and Opportunities are all looked up by
            ' name under it.
            Dim tFolder As Outlook.MAPIFolder = olapp.Session.GetFolderFromID(AccountProfileFolder, mystoreid)
            If tFolder Is Nothing Then
                objRDOSession.Logoff()
                objRDOSession = Nothing
                MySafeMailItem = Nothing
                objView = Nothing
                newNote = Nothing
                att = Nothing
                oItem = Nothing
                s = Nothing
                models = Nothing
                SOFolder = Nothing
                nFolder = Nothing
                olObj = Nothing
                DupSearch = Nothing
                insp = Nothing
                DescPane = Nothing
                OppBox = Nothing
                f.Hide()
                f.Close()
                f.Dispose()
                Exit Sub
            End If
            Dim saveFolder As Outlook.MAPIFolder
            ' The save folder name defaults to Email. If that folder cannot be opened, the error
            ' is swallowed and cleared, and Notes is used instead.
            If myemailfolder = "" Then myemailfolder = "Email"
            saveFolder = tFolder.Folders.Item(myemailfolder)
            Err.Clear()
            If TypeName(saveFolder) = "Nothing" Then
                saveFolder = tFolder.Folders("Notes")
            End If
            ' A save folder with no user-defined properties is treated as not set up for notes, so
            ' nothing is filed.
            If saveFolder.UserDefinedProperties.Count = 0 Then
                objRDOSession.Logoff()
                objRDOSession = Nothing
                MySafeMailItem = Nothing
                objView = Nothing
                newNote = Nothing
                att = Nothing
                oItem = Nothing
                s = Nothing
                models = Nothing
                SOFolder = Nothing
                nFolder = Nothing
                olObj = Nothing
                DupSearch = Nothing
                insp = Nothing
                DescPane = Nothing
                OppBox = Nothing
                f.Hide()
                f.Close()
                f.Dispose()
                Exit Sub
            End If
            ' The same folder is opened again through the RDO session, because the note is created
            ' as an RDO post item in it.
            Dim ffolder As Redemption.RDOFolder = objRDOSession.GetFolderFromID(saveFolder.EntryID, saveFolder.StoreID)
            Dim SearchItems As Outlook.Items = Nothing
            ' This is the duplicate guard. A note whose NoteID equals this mail's entry ID means
            ' the mail was filed before, so the run stops. NoteID is written further down from
            ' MySafeMailItem.EntryID, and both places must use the same value.
            SearchItems = saveFolder.Items().Restrict("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID"" = '" & MySafeMailItem.EntryID & "'")
            ' Restrict can leave Nothing when the filter fails under Resume Next. Only a real
            ' result with at least one match stops the run.
            If TypeName(SearchItems) <> "Nothing" Then
                If SearchItems.Count > 0 Then
                    SearchItems = Nothing
                    objRDOSession.Logoff()
                    objRDOSession = Nothing
                    MySafeMailItem = Nothing
                    objView = Nothing
                    newNote = Nothing
                    att = Nothing
                    oItem = Nothing
                    s = Nothing
                    models = Nothing
                    SOFolder = Nothing
                    nFolder = Nothing
                    olObj = Nothing
                    DupSearch = Nothing
                    insp = Nothing
                    DescPane = Nothing
                    OppBox = Nothing
                    f.Hide()
                    f.Close()
                    f.Dispose()
                    Exit Sub
                End If
            End If
            SearchItems = Nothing
            ' Resolves the sender's SMTP address. SMTP senders use the address as given. Exchange
            ' senders are resolved only when SaveExchangeEmail is "1" and otherwise end the run.
            ' Any other type falls back to the raw sender address.
            If MySafeMailItem.SenderEmailType = "SMTP" Then
                ExchangeSender = MySafeMailItem.SenderEmailAddress
            Else
                If MySafeMailItem.SenderEmailType = "EX" Then
                    If SaveExchangeEmail = "1" Then
                        ExchangeSender = MySafeMailItem.Sender.GetExchangeUser.PrimarySmtpAddress
                    Else
                        objRDOSession.Logoff()
                        objRDOSession = Nothing
                        MySafeMailItem = Nothing
                        objView = Nothing
                        newNote = Nothing
                        att = Nothing
                        oItem = Nothing
                        s = Nothing
                        models = Nothing
                        SOFolder = Nothing
                        nFolder = Nothing
                        olObj = Nothing
                        DupSearch = Nothing
                        insp = Nothing
                        DescPane = Nothing
                        OppBox = Nothing
                        f.Hide()
                        f.Close()
                        f.Dispose()
                        Exit Sub
                    End If
                Else
                    'this is my work around for the other email types.
                    ExchangeSender = MySafeMailItem.SenderEmailAddress
                End If
                ' This contact pre-check sits inside the Else of the SMTP test, so only non-SMTP
                ' senders pass through it. SMTP senders go straight on to the recipient check.
                mAFrom = ExchangeSender
                ' The wait form shows the sender's display name while the contact search runs.
                f.Label1.Text = " Searching for " & MySafeMailItem.SenderName
                f.Label1.Refresh()
                f.Show()
                ' An empty resolved address cannot match a contact, so filing stops.
                If mAFrom = "" Then
                    objRDOSession.Logoff()
                    objRDOSession = Nothing
                    MySafeMailItem = Nothing
                    objView = Nothing
                    newNote = Nothing
                    att = Nothing
                    oItem = Nothing
                    s = Nothing
                    models = Nothing
                    SOFolder = Nothing
                    nFolder = Nothing
                    olObj = Nothing
                    DupSearch = Nothing
                    insp = Nothing
                    DescPane = Nothing
                    OppBox = Nothing
                    f.Hide()
                    f.Close()
                    f.Dispose()
                    Exit Sub
                End If
                If enableDesktopSearch = "1" Then
                    custFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" ci_phrasematch '" & Replace(ExchangeSender, "'", "''") & "' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" ci_phrasematch '%" & Replace(ExchangeSender, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" ci_phrasematch '%" & Replace(ExchangeSender, "'", "''") & "%'"
                Else
                    custFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(ExchangeSender, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(ExchangeSender, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & Replace(ExchangeSender, "'", "''") & "%'"
                End If
                ' Any matching contact lets filing go on. The match is used only as a gate here.
                MyItems = tFolder.Folders.Item("Account Contacts").Items.Restrict(custFilter)
                If TypeName(MyItems) = "Nothing" Then
                    objRDOSession.Logoff()
                    objRDOSession = Nothing
                    MySafeMailItem = Nothing
                    objView = Nothing
                    newNote = Nothing
                    att = Nothing
                    oItem = Nothing
                    s = Nothing
                    models = Nothing
                    SOFolder = Nothing
                    nFolder = Nothing
                    olObj = Nothing
                    DupSearch = Nothing
                    insp = Nothing
                    DescPane = Nothing
                    OppBox = Nothing
                    f.Hide()
                    f.Close()
                    f.Dispose()
                    Exit Sub
                End If
                If MyItems.Count > 0 Then
                    s = MyItems.Item(1)
                Else
                    objRDOSession.Logoff()
                    objRDOSession = Nothing
                    MySafeMailItem = Nothing
                    objView = Nothing
                    newNote = Nothing
                    att = Nothing
                    oItem = Nothing
                    s = Nothing
                    models = Nothing
                    SOFolder = Nothing
                    nFolder = Nothing
                    olObj = Nothing
                    DupSearch = Nothing
                    insp = Nothing
                    DescPane = Nothing
                    OppBox = Nothing
                    f.Hide()
                    f.Close()
                    f.Dispose()
                    Exit Sub
                End If
            End If
            ' Mail with no To recipients is not filed.
            If MySafeMailItem.To = "" Then
                objRDOSession.Logoff()
                objRDOSession = Nothing
                MySafeMailItem = Nothing
                objView = Nothing
                newNote = Nothing
                att = Nothing
                oItem = Nothing
                s = Nothing
                models = Nothing
                SOFolder = Nothing
                nFolder = Nothing
                olObj = Nothing
                DupSearch = Nothing
                insp = Nothing
                DescPane = Nothing
                OppBox = Nothing
                f.Hide()
                f.Close()
                f.Dispose()
                Exit Sub
            End If

            If myemailfolder = "" Then aCreateNote = "Email"
            ' s is cleared, so the contact found by the pre-check is not reused. The contact
            ' branch below searches again with its own filter.
            oItem = Nothing
            s = Nothing

            ' An item in Drop Downs with RecordType 'Opportunity Email' sets three things: the
            ' subject marker that precedes an opportunity number, the opportunity property to
            ' search, and the number's length.
            Dim MyOppItem As Outlook.PostItem = tFolder.Folders.Item("Drop Downs").Items.Find("[RecordType] = 'Opportunity Email'")
            Dim OppEmailSubject As String
            Dim OppDescBox As String
            Dim OppDescBoxValue As Integer

            ' Without that item the defaults apply: marker Quote#, property Quote Number with its
            ' space written as %20, and a length of 9 characters.
            If MyOppItem Is Nothing Then
                OppEmailSubject = "Quote#"
                OppDescBox = "Quote%20Number"
                OppDescBoxValue = 9
            Else
                OppEmailSubject = MyOppItem.Subject
                OppDescBox = MyOppItem.UserProperties("Other").Value
                ' Spaces become %20 because the name is placed inside a DASL property path.
                OppDescBox = Replace(OppDescBox, " ", "%20")
                ' The key length is read from TextBox1 on the Description page of the item's
                ' inspector. A non-numeric value fails the conversion and leaves the length at 0
                ' under Resume Next.
                Dim DescPaneForm As Object = MyOppItem.GetInspector.ModifiedFormPages("Description")
                Dim SourceBox As Object = DescPaneForm.Controls("TextBox1")
                OppDescBoxValue = SourceBox.Value
                DescPaneForm = Nothing
                SourceBox = Nothing
            End If
            Dim OpportunityKey As String
            ' The key is the fixed-length text right after the marker. With marker Quote#, length
            ' 9 and subject "Re: Quote#123456789 update", InStr gives 5, the start is 5 + 6 = 11,
            ' and Mid returns 123456789. If the subject ends sooner, Mid just returns fewer
            ' characters.
            If InStr(MySafeMailItem.Subject, OppEmailSubject) > 0 Then
                OpportunityKey = Mid(MySafeMailItem.Subject, InStr(MySafeMailItem.Subject, OppEmailSubject) + Len(OppEmailSubject), OppDescBoxValue)
                Dim OppSearch As Outlook.MAPIFolder = tFolder.Folders.Item("Opportunities")
                ' An opportunity matches when its key property contains the key anywhere. A short
                ' key can therefore match several items, and only the first result is used.
                sFilter2 = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & OppDescBox & """ Like '%" & Replace(OpportunityKey, "'", "''") & "%')"
                SearchItems = OppSearch.Items.Restrict(sFilter2)
                ' A key of "" would turn the filter into Like '%%' and match broadly, so an empty
                ' key never counts as a match.
                If TypeName(SearchItems) <> "Nothing" AndAlso OpportunityKey <> "" AndAlso SearchItems.Count > 0 Then
                    NoteExists = True
                    NoteExistsItem = SearchItems.Item(1)
                End If
                OppSearch = Nothing
                SearchItems = Nothing
            End If
            ' Opportunity branch: the note takes its account, contact and opportunity fields from
            ' the matched opportunity item, and no contact is searched.
            If NoteExists = True Then


                ' Only creating the note jumps to Error_Handler on failure, because nothing below
                ' can work without it. Resume Next is restored right after.
                On Error GoTo Error_Handler
                newNote = ffolder.Items.Add("IPM.Post.Note")
                On Error Resume Next
                newNote.UserProperties("AccountID").Value = NoteExistsItem.UserProperties("AccountID").Value
                AccountID = NoteExistsItem.UserProperties("AccountID").Value
                newNote.UserProperties("ContactID").Value = NoteExistsItem.UserProperties("ContactID").Value
                ' Add with the third argument True also adds each NS property to the folder's
                ' fields before the values are copied in.
                newNote.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
                newNote.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)
                newNote.UserProperties.Add("NSNoteID", Outlook.OlUserPropertyType.olText, True)
                newNote.UserProperties("NSAccountID").Value = NoteExistsItem.UserProperties("NSAccountID").Value
                newNote.UserProperties("NSContactID").Value = NoteExistsItem.UserProperties("NSContactID").Value
                newNote.UserProperties("NSOppID").Value = NoteExistsItem.UserProperties("NSOppID").Value
                newNote.UserProperties("Account Manager").Value = NoteExistsItem.UserProperties("Account Manager").Value
                newNote.UserProperties("Alignment").Value = NoteExistsItem.UserProperties("Alignment").Value
                newNote.UserProperties("Type").Value = "Email (Received)"
                ' NoteID links the note to this mail. The duplicate guard above searches for
                ' exactly this value, so the two must stay in step.
                newNote.UserProperties("NoteID").Value = MySafeMailItem.EntryID
                newNote.UserProperties("Creator").Value = GetUserName()
                newNote.UserProperties("Last Changed By").Value = GetUserName()
                ' The note shows the current Outlook user as its sender, looked up as an RDO
                ' address entry from the session's current user.
                rdoCurrentUser = objRDOSession.AddressBook.GetAddressEntryFromID(olapp.Application.Session.CurrentUser.EntryID)
                newNote.SentOnBehalfOf = rdoCurrentUser
                newNote.Sender = rdoCurrentUser
                ' An HTML mail body is copied as is. A plain-text body is stored with two leading
                ' line breaks.
                newNote.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
                newNote.Subject = MySafeMailItem.Subject
                If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                    newNote.HTMLBody = MySafeMailItem.HTMLBody
                Else
                    newNote.Body = vbCrLf & vbCrLf & MySafeMailItem.Body
                End If
                newNote.UserProperties("Account Manager").Value = NoteExistsItem.UserProperties("Account Manager").Value
                newNote.UserProperties("Team").Value = NoteExistsItem.UserProperties("Team").Value
                newNote.UserProperties("Account Name").Value = NoteExistsItem.UserProperties("Account Name").Value
                newNote.UserProperties("Contact Name").Value = NoteExistsItem.UserProperties("Contact Name").Value
                newNote.UserProperties("AccountID").Value = NoteExistsItem.UserProperties("AccountID").Value
                newNote.UserProperties("ContactID").Value = NoteExistsItem.UserProperties("ContactID").Value
                newNote.UserProperties("OppID").Value = NoteExistsItem.UserProperties("OppID").Value
                newNote.UserProperties("Opportunity Name").Value = NoteExistsItem.UserProperties("Opportunity Name").Value
                ' Activity Date is first set to now and then replaced by the mail's sent time, so
                ' the sent time is the value kept.
                newNote.UserProperties("Activity Date").Value = Now
                newNote.UserProperties("Activity Date").Value = MySafeMailItem.SentOn
                newNote.UserProperties("Original Sender").Value = MySafeMailItem.SenderName
                newNote.UserProperties("Original Sent Time").Value = MySafeMailItem.SentOn
                ' The note is saved here only when the opportunity supplied an OppID. A failed
                ' save shows a message but does not stop the run.
                Err.Clear()
                If newNote.UserProperties("OppID").Value <> "" Then
                    newNote.Save()
                End If
                If Err.Number > 0 Then
                    MsgBox("Note not saved " & Err.Description)
                End If
                ' OneDrivePath is the root folder for .eml copies. If it is empty, the mail is
                ' embedded in the note instead.
                OneDrivePath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\Outlook\\Options\\SalesOutlook", "OneDrivePath", "")
                sFolder = ""
                ' The subfolder is named after the account, or after the contact when there is no
                ' account name. With neither name, the rest of this branch is skipped, including
                ' the second save and the flagging of the mail.
                sFolder = Trim(newNote.UserProperties("Account Name").Value)
                If sFolder = "" Then sFolder = Trim(newNote.UserProperties("Contact Name").Value)
                If sFolder = "" Then GoTo NoSaveFolder
                ' Characters that are invalid or awkward in a folder name become spaces. Double
                ' spaces are collapsed only once, early in the chain, so later replacements can
                ' leave runs of spaces: "A & B" becomes "A   B".
                sFolder = Replace(sFolder, "'", " ")
                sFolder = Replace(sFolder, ":", " ")
                sFolder = Replace(sFolder, "\", " ")
                sFolder = Replace(sFolder, "/", " ")
                sFolder = Replace(sFolder, "'", " ")
                sFolder = Replace(sFolder, ",", " ")
                sFolder = Replace(sFolder, "  ", " ")
                sFolder = Replace(sFolder, "?", " ")
                sFolder = Replace(sFolder, "&", " ")
                sFolder = Replace(sFolder, "*", " ")
                sFolder = Replace(sFolder, vbNewLine, " ")
                sFolder = Replace(sFolder, vbTab, " ")
                sFolder = Replace(sFolder, "#", " ")
                sFolder = Replace(sFolder, "!", " ")
                sFolder = Replace(sFolder, "+", " ")
                sFolder = Replace(sFolder, "|", " ")
                sFolder = Replace(sFolder, "=", " ")
                sFolder = Replace(sFolder, "$", " ")
                sFolder = Replace(sFolder, "@", " ")
                sFolder = Replace(sFolder, ">", " ")
                sFolder = Replace(sFolder, "<", " ")
                sFolder = Replace(sFolder, "`", " ")
                sFolder = Replace(sFolder, """", " ")
                sFolder = Replace(sFolder, "%", " ")
                sFolder = Replace(sFolder, "~", " ")
                sFolder = Replace(sFolder, "(", " ")
                sFolder = Replace(sFolder, ")", " ")
                sFolder = Trim(sFolder)
                ' Wrapping the name in backslashes lets it be appended to the root and also reused
                ' as the relative path stored on the note.
                sFolder = "\" & sFolder & "\"
                If OneDrivePath <> "" Then OneDrivePath = OneDrivePath & sFolder
                ' With no root configured the path is empty, so creating or listing the directory
                ' fails. Resume Next then goes on with Filecnt still 0, and the empty path leads
                ' to the embedding branch.
                If Not System.IO.Directory.Exists(OneDrivePath) Then System.IO.Directory.CreateDirectory(OneDrivePath)
                Filecnt = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Length
                ' A subfolder that already holds more than 49990 .eml files gets no more. The mail
                ' is embedded instead.
                If Filecnt > 49990 Then
                    OneDrivePath = ""
                End If
                If OneDrivePath <> "" Then
                    ' The name is built as account-Received-opportunity-subject-user-sent time.
                    ' Dots are replaced too, so the only dot left is the .eml extension added on
                    ' save. The separators in the sent time also become spaces.
                    cFileName = Trim(newNote.UserProperties("Account Name").Value) & "-Received-" & newNote.UserProperties("Opportunity Name").Value & "-" & newNote.Subject & "-" & WhoAmI & "-" & CStr(MySafeMailItem.SentOn)
                    cFileName = Replace(cFileName, ":", " ")
                    cFileName = Replace(cFileName, "\", " ")
                    cFileName = Replace(cFileName, "/", " ")
                    cFileName = Replace(cFileName, "'", " ")
                    cFileName = Replace(cFileName, ",", " ")
                    cFileName = Replace(cFileName, ".", " ")
                    cFileName = Replace(cFileName, "  ", " ")
                    cFileName = Replace(cFileName, "?", " ")
                    cFileName = Replace(cFileName, "&", " ")
                    cFileName = Replace(cFileName, "*", " ")
                    cFileName = Replace(cFileName, vbNewLine, " ")
                    cFileName = Replace(cFileName, vbTab, " ")
                    cFileName = Replace(cFileName, "#", " ")
                    cFileName = Replace(cFileName, "!", " ")
                    cFileName = Replace(cFileName, "+", " ")
                    cFileName = Replace(cFileName, "|", " ")
                    cFileName = Replace(cFileName, "=", " ")
                    cFileName = Replace(cFileName, "$", " ")
                    cFileName = Replace(cFileName, "@", " ")
                    cFileName = Replace(cFileName, "`", " ")
                    cFileName = Replace(cFileName, """", " ")
                    cFileName = Replace(cFileName, "~", " ")
                    cFileName = Replace(cFileName, "'", " ")
                    cFileName = Replace(cFileName, ":", " ")
                    cFileName = Replace(cFileName, "%", " ")
                    cFileName = Replace(cFileName, ">", " ")
                    cFileName = Replace(cFileName, "<", " ")
                    cFileName = Trim(cFileName)
                    ' Caps path plus name at 250 characters before .eml is added. For example, a
                    ' 60-character path and a 220-character name give 280, so 30 characters are
                    ' cut from the end of the name, leaving 250, or 254 with the extension.
                    If Len(OneDrivePath & cFileName) >= 250 Then
                        Dim strTrim As Int16
                        strTrim = Len(OneDrivePath & cFileName) - 250
                        cFileName = Mid(cFileName, 1, Len(cFileName) - strTrim)
                    End If
                    ' Writes the whole mail as an RFC 822 .eml file through the SafeMailItem.
                    MySafeMailItem.SaveAs(OneDrivePath & cFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                    newNote.UserProperties.Add("OneDriveAttachment", Outlook.OlUserPropertyType.olText, True)
                    ' The note body is rebuilt with the attachment count and the mail size in
                    ' front, replacing the body copied earlier.
                    If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                        newNote.HTMLBody = "Attachments " & MySafeMailItem.Attachments.Count & "<BR>" & "File Size " & MySafeMailItem.Size & "<BR>" & MySafeMailItem.HTMLBody
                    Else
                        newNote.Body = "Attachments " & MySafeMailItem.Attachments.Count & vbNewLine & "File Size " & MySafeMailItem.Size & vbNewLine & vbNewLine & MySafeMailItem.Body
                    End If
                    ' The stored path is relative to OneDrivePath and starts with the
                    ' backslash-wrapped account subfolder.
                    newNote.UserProperties("OneDriveAttachment").Value = sFolder & cFileName & ".eml"
                Else
                    ' Embedding branch. A mail under the size limit is attached whole as an item.
                    ' A larger mail is not attached; only the names of its attachments over 10000
                    ' bytes are listed at the top of the note.
                    If LargeAttachmentSizeLimit = 0 Then LargeAttachmentSizeLimit = 1200000
                    If MySafeMailItem.Size < LargeAttachmentSizeLimit Then
                        newNote.Attachments.Add(MySafeMailItem, , , MySafeMailItem.Subject)
                    Else
                        att = MySafeMailItem.Attachments
                        ' Each name is prepended, so the order is reversed: attachments a then b
                        ' give b<BR>a<BR> followed by the existing body.
                        For Each oAttchmnt In att
                            If oAttchmnt.Size > 10000 Then
                                newNote.HTMLBody = oAttchmnt.FileName & "<BR>" & newNote.HTMLBody
                            End If
                        Next
                        att = Nothing
                        Err.Clear()
                    End If

                    Err.Clear()
                End If

                ' The note is saved again only when it has a ContactID. This also covers notes
                ' that the OppID check above did not save.
                If newNote.UserProperties("ContactID").Value <> "" Then
                    newNote.Save()
                End If
                ' The original mail is marked as filed. An unflagged mail becomes flag-complete,
                ' and FlagRequest and BillingInformation both get "SO Auto Filed".
                If MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                    MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                End If
                MySafeMailItem.FlagRequest = "SO Auto Filed"
                MySafeMailItem.BillingInformation = "SO Auto Filed"
                MySafeMailItem.Save()
                If Err.Number <> 0 Then
                    MsgBox("Note was not saved " & Err.Description)
                    GoTo NoteExists
                End If
                GoTo NoteExists
            End If
            ' Contact branch: no opportunity matched, so the note is built from the sender's
            ' account contact.
            nFolder = tFolder.Folders.Item("Account Contacts")
            If TypeName(nFolder) = "Nothing" Then GoTo NoteExists
            ' Exchange senders again need SaveExchangeEmail "1". Every other type, SMTP included,
            ' uses the raw sender address.
            If MySafeMailItem.SenderEmailType = "EX" Then
                If SaveExchangeEmail = "1" Then
                    ExchangeSender = MySafeMailItem.Sender.GetExchangeUser.PrimarySmtpAddress
                Else
                    objRDOSession.Logoff()
                    objRDOSession = Nothing
                    MySafeMailItem = Nothing
                    objView = Nothing
                    newNote = Nothing
                    att = Nothing
                    oItem = Nothing
                    s = Nothing
                    models = Nothing
                    SOFolder = Nothing
                    nFolder = Nothing
                    olObj = Nothing
                    DupSearch = Nothing
                    insp = Nothing
                    DescPane = Nothing
                    OppBox = Nothing
                    f.Hide()
                    f.Close()
                    f.Dispose()
                    Exit Sub
                End If
            Else
                ExchangeSender = MySafeMailItem.SenderEmailAddress
            End If

            mAFrom = ExchangeSender
            If mAFrom = "" Then GoTo NoteExists
            ' This search always uses Like, whatever the desktop search setting, and the first
            ' matching contact is used.
            custFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(ExchangeSender, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(ExchangeSender, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(ExchangeSender, "'", "''") & "%'"
            MyItems = tFolder.Folders.Item("Account Contacts").Items.Restrict(custFilter)
            If TypeName(MyItems) = "Nothing" Then
                GoTo NoteExists
            End If
            If MyItems.Count > 0 Then
                s = MyItems.Item(1)
            Else
                GoTo NoteExists
            End If

            NoteExists = False


            If TypeName(s) = "Nothing" Then
                If NoteExists = False Then GoTo NoteExists
            End If

            ' A contact marked Do Not Autofile blocks filing. If the property is missing, the
            ' assignment fails under Resume Next and the flag stays False.
            Dim DoNotFile As Boolean = False
            DoNotFile = s.UserProperties("Do Not Autofile").Value
            If DoNotFile = True Then
                GoTo NoteExists
            End If
            DoNotFile = False
            ' A contact with Private Folder set gets its notes in the folder named by its
            ' PrivateEntryID and PrivateStoreID, or in Notes if that folder cannot be opened.
            ' ffolder is reopened through RDO to match.
            DoNotFile = s.UserProperties("Private Folder").Value
            If DoNotFile = True Then
                saveFolder = Nothing
                saveFolder = olapp.Session.GetFolderFromID(s.UserProperties("PrivateEntryID").Value, s.UserProperties("PrivateStoreID").Value)
                If TypeName(saveFolder) = "Nothing" Then
                    saveFolder = tFolder.Folders.Item("Notes")
                End If
                ffolder = objRDOSession.GetFolderFromID(saveFolder.EntryID, saveFolder.StoreID)
            End If
            ' With SaveEmailOpportunity "1", the note is linked to the contact's opportunity with
            ' the latest ReceivedTime. With no match, reading item 1 fails, ObjectExists stays
            ' Nothing, and both opportunity fields stay empty.
            If SaveEmailOpp = "1" Then
                Oppid = ""
                OppName = ""
                MyItems1 = tFolder.Folders.Item("Opportunities").Items.Restrict("[ContactID] = '" & s.UserProperties("ContactID").Value & "'")
                MyItems1.Sort("[ReceivedTime]", True)
                ObjectExists = MyItems1(1)
                If TypeName(ObjectExists) <> "Nothing" Then
                    Oppid = ObjectExists.UserProperties("OppID").Value
                    OppName = ObjectExists.UserProperties("Opportunity Name").Value
                End If
                MyItems1 = Nothing
                ObjectExists = Nothing
            End If
            On Error GoTo Error_Handler
            newNote = ffolder.Items.Add("IPM.Post.Note")
            On Error Resume Next
            ' Account and contact IDs and owners come from the contact item. The account and
            ' contact names come from its CompanyName and FullName.
            newNote.UserProperties("AccountID").Value = s.UserProperties("AccountID").Value
            AccountID = s.UserProperties("AccountID").Value
            newNote.UserProperties("ContactID").Value = s.UserProperties("ContactID").Value
            newNote.UserProperties("Account Manager").Value = s.UserProperties("Account Manager").Value
            newNote.UserProperties("Team").Value = s.UserProperties("Team").Value
            newNote.UserProperties("Alignment").Value = s.UserProperties("Alignment").Value
            newNote.UserProperties("Account Name").Value = s.CompanyName
            newNote.UserProperties("Contact Name").Value = s.FullName
            newNote.UserProperties("Type").Value = "Email (Received)"
            newNote.UserProperties("NoteID").Value = MySafeMailItem.EntryID
            newNote.UserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True)
            newNote.UserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True)
            newNote.UserProperties.Add("NSNoteID", Outlook.OlUserPropertyType.olText, True)
            newNote.UserProperties("NSAccountID").Value = s.UserProperties("NSAccountID").Value
            newNote.UserProperties("NSContactID").Value = s.UserProperties("NSContactID").Value
            newNote.UserProperties("Last Changed By").Value = GetUserName()
            newNote.UserProperties("Opportunity Name").Value = OppName
            newNote.UserProperties("OppID").Value = Oppid
            rdoCurrentUser = objRDOSession.AddressBook.GetAddressEntryFromID(olapp.Application.Session.CurrentUser.EntryID)
            newNote.SentOnBehalfOf = rdoCurrentUser
            newNote.Sender = rdoCurrentUser
            newNote.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
            newNote.Subject = MySafeMailItem.Subject
            If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                newNote.HTMLBody = MySafeMailItem.HTMLBody
            Else
                newNote.Body = vbCrLf & vbCrLf & MySafeMailItem.Body
            End If
            If NoteExists = True Then
                newNote.UserProperties("Account Manager").Value = NoteExistsItem.UserProperties("Account Manager").Value
                newNote.UserProperties("Team").Value = NoteExistsItem.UserProperties("Team").Value
                newNote.UserProperties("Account Name").Value = NoteExistsItem.UserProperties("Account Name").Value
                newNote.UserProperties("Contact Name").Value = NoteExistsItem.UserProperties("Contact Name").Value
                newNote.UserProperties("AccountID").Value = NoteExistsItem.UserProperties("AccountID").Value
                newNote.UserProperties("ContactID").Value = NoteExistsItem.UserProperties("ContactID").Value
                newNote.UserProperties("OppID").Value = NoteExistsItem.UserProperties("OppID").Value
                newNote.UserProperties("Opportunity Name").Value = NoteExistsItem.UserProperties("Opportunity Name").Value
                newNote.UserProperties("NSAccountID").Value = NoteExistsItem.UserProperties("NSAccountID").Value
                newNote.UserProperties("NSContactID").Value = NoteExistsItem.UserProperties("NSContactID").Value
                newNote.UserProperties("NSOppID").Value = NoteExistsItem.UserProperties("NSOppID").Value
            End If
            newNote.UserProperties("Activity Date").Value = Now
            newNote.UserProperties("Activity Date").Value = MySafeMailItem.SentOn
            newNote.UserProperties("Original Sender").Value = MySafeMailItem.SenderName
            newNote.UserProperties("Original Sent Time").Value = MySafeMailItem.SentOn
            Err.Clear()
            If Err.Number > 0 Then
                MsgBox("Note was not saved " & Err.Description)
            End If
            ' The .eml handling follows the opportunity branch with two differences: there is no
            ' exit when both names are empty, and the file name uses the contact name in place of
            ' the opportunity name.
            OneDrivePath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\\Microsoft\\Office\\9.0\Outlook\\Options\\SalesOutlook", "OneDrivePath", "")
            sFolder = ""
            sFolder = Trim(newNote.UserProperties("Account Name").Value)
            If sFolder = "" Then sFolder = Trim(newNote.UserProperties("Contact Name").Value)
            sFolder = Replace(sFolder, "'", " ")
            sFolder = Replace(sFolder, ":", " ")
            sFolder = Replace(sFolder, "\", " ")
            sFolder = Replace(sFolder, "/", " ")
            sFolder = Replace(sFolder, "'", " ")
            sFolder = Replace(sFolder, ",", " ")
            sFolder = Replace(sFolder, "  ", " ")
            sFolder = Replace(sFolder, "?", " ")
            sFolder = Replace(sFolder, "&", " ")
            sFolder = Replace(sFolder, "*", " ")
            sFolder = Replace(sFolder, vbNewLine, " ")
            sFolder = Replace(sFolder, vbTab, " ")
            sFolder = Replace(sFolder, "#", " ")
            sFolder = Replace(sFolder, "!", " ")
            sFolder = Replace(sFolder, "+", " ")
            sFolder = Replace(sFolder, "|", " ")
            sFolder = Replace(sFolder, "=", " ")
            sFolder = Replace(sFolder, "$", " ")
            sFolder = Replace(sFolder, "@", " ")
            sFolder = Replace(sFolder, ">", " ")
            sFolder = Replace(sFolder, "<", " ")
            sFolder = Replace(sFolder, "`", " ")
            sFolder = Replace(sFolder, """", " ")
            sFolder = Replace(sFolder, "%", " ")
            sFolder = Replace(sFolder, "~", " ")
            sFolder = Replace(sFolder, "(", " ")
            sFolder = Replace(sFolder, ")", " ")
            sFolder = Trim(sFolder)
            sFolder = "\" & sFolder & "\"
            If OneDrivePath <> "" Then OneDrivePath = OneDrivePath & sFolder
            If Not System.IO.Directory.Exists(OneDrivePath) Then System.IO.Directory.CreateDirectory(OneDrivePath)
            Filecnt = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Length
            If Filecnt > 49990 Then
                OneDrivePath = ""
            End If
            If OneDrivePath <> "" Then
                cFileName = Trim(newNote.UserProperties("Account Name").Value) & "-Received-" & newNote.UserProperties("Contact Name").Value & "-" & newNote.Subject & "-" & WhoAmI & "-" & CStr(MySafeMailItem.SentOn)
                cFileName = Replace(cFileName, "\", " ")
                cFileName = Replace(cFileName, "/", " ")
                cFileName = Replace(cFileName, "'", " ")
                cFileName = Replace(cFileName, ",", " ")
                cFileName = Replace(cFileName, ".", " ")
                cFileName = Replace(cFileName, "  ", " ")
                cFileName = Replace(cFileName, "?", " ")
                cFileName = Replace(cFileName, "&", " ")
                cFileName = Replace(cFileName, "*", " ")
                cFileName = Replace(cFileName, vbNewLine, " ")
                cFileName = Replace(cFileName, vbTab, " ")
                cFileName = Replace(cFileName, "#", " ")
                cFileName = Replace(cFileName, "!", " ")
                cFileName = Replace(cFileName, "+", " ")
                cFileName = Replace(cFileName, "|", " ")
                cFileName = Replace(cFileName, "=", " ")
                cFileName = Replace(cFileName, "$", " ")
                cFileName = Replace(cFileName, "@", " ")
                cFileName = Replace(cFileName, "`", " ")
                cFileName = Replace(cFileName, """", " ")
                cFileName = Replace(cFileName, "~", " ")
                cFileName = Replace(cFileName, "'", " ")
                cFileName = Replace(cFileName, ":", " ")
                cFileName = Replace(cFileName, "%", " ")
                cFileName = Replace(cFileName, ">", " ")
                cFileName = Replace(cFileName, "<", " ")
                cFileName = Trim(cFileName)
                If Len(OneDrivePath & cFileName) >= 250 Then
                    Dim strTrim As Int16
                    strTrim = Len(OneDrivePath & cFileName) - 250
                    cFileName = Mid(cFileName, 1, Len(cFileName) - strTrim)
                End If
                Err.Clear()
                MySafeMailItem.SaveAs(OneDrivePath & cFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                newNote.UserProperties.Add("OneDriveAttachment", Outlook.OlUserPropertyType.olText, True)
                newNote.UserProperties.Add("OneDriveAttachment", Outlook.OlUserPropertyType.olText, False)
                newNote.UserProperties("OneDriveAttachment").Value = sFolder & cFileName & ".eml"
                If MySafeMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML Then
                    newNote.HTMLBody = "Attachments " & MySafeMailItem.Attachments.Count & "<BR>" & "File Size " & MySafeMailItem.Size & "<BR>" & MySafeMailItem.HTMLBody
                Else
                    newNote.Body = "Attachments " & MySafeMailItem.Attachments.Count & vbNewLine & "File Size " & MySafeMailItem.Size & vbNewLine & vbNewLine & MySafeMailItem.Body
                End If
            Else
                ' Same embedding rule as in the opportunity branch, except that attachments over
                ' 1000 bytes are listed here.
                If LargeAttachmentSizeLimit = 0 Then LargeAttachmentSizeLimit = 1200000
                If MySafeMailItem.Size < LargeAttachmentSizeLimit Then
                    newNote.Attachments.Add(MySafeMailItem, , , MySafeMailItem.Subject)
                Else
                    att = MySafeMailItem.Attachments
                    For Each oAttchmnt In att
                        If oAttchmnt.Size > 1000 Then
                            newNote.HTMLBody = oAttchmnt.FileName & "<BR>" & newNote.HTMLBody
                        End If
                    Next
                    Err.Clear()
                    att = Nothing
                End If


            End If
            Err.Clear()
            ' The note is saved only when the contact supplied a ContactID. A failed save ends the
            ' run before the mail is marked as filed.
            If newNote.UserProperties("ContactID").Value <> "" Then
                newNote.Save()
            End If
            If Err.Number <> 0 Then
                MsgBox("Note was not saved " & Err.Description)
                GoTo NoteExists
            End If
            If MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
            End If
            If MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                MySafeMailItem.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
            End If
            ' Tags the original mail as filed, the same way as in the opportunity branch.
            MySafeMailItem.FlagRequest = "SO Auto Filed"
            MySafeMailItem.BillingInformation = "SO Auto Filed"
            Err.Clear()
            ' A failed save of the mail jumps to Error_Handler, which shows the error number and
            ' text before the cleanup.
            On Error GoTo Error_Handler
            MySafeMailItem.Save()
            On Error Resume Next
            If Err.Number > 0 Then
                MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")
            End If


' Reached from the opportunity branch when no folder name is available, or by falling through at
' the end of the contact branch. Both paths continue into the shared cleanup.
NoSaveFolder:
            s = Nothing


        End If


' Shared exit. It logs off the RDO session, drops the COM references and closes the wait form;
' every early exit above repeats the same steps inline.
NoteExists:
        objRDOSession.Logoff()
        objRDOSession = Nothing
        MySafeMailItem = Nothing
        objView = Nothing
        newNote = Nothing
        att = Nothing
        oItem = Nothing
        s = Nothing
        models = Nothing
        SOFolder = Nothing
        nFolder = Nothing
        olObj = Nothing
        DupSearch = Nothing
        insp = Nothing
        DescPane = Nothing
        OppBox = Nothing
        f.Hide()
        f.Close()
        f.Dispose()
        Exit Sub
' Reached only from the three On Error GoTo sections. It shows the error and then runs the shared
' cleanup.
Error_Handler:
        MsgBox(Err.Number & " - " & Err.Description, vbCritical, "SalesOutlook")
        GoTo NoteExists
    End Sub
End Class
