' Files received Inbox mail into account records by matching each sender to a contact and posting
' a note that copies the contact's account fields and the mail's subject and body. Only mails
' received since the stored run date, with empty billing information and message class IPM.Note,
' are visited. The mail is saved as an .eml file under a per-account folder below a configured
' OneDrive path, or attached to the note when no path is set or the folder holds too many files.
' After a successful post the mail is flagged and its billing information set, which keeps it out
' of later runs. Settings and the run date live in one current-user registry key, the run date is
' rewritten at the end, and a log file is recreated on each run.
Imports System.IO
Imports Microsoft.Win32

Partial Module Module1

    Sub FileInboxItemsRDO()
        ' Holds the sanitized per-account folder, wrapped in backslashes; it is set only when a
        ' OneDrive path is configured, and is reused for both the save path and the value stored
        ' on the note.
        Dim OneDriveAttachmentsPath As String = ""
        ' Holds a count of .eml files, not a byte size; it is compared against 49990 to choose
        ' between saving a file and attaching the mail.
        Dim filesize As Double = 0
        Dim objOutlook As Microsoft.Office.Interop.Outlook.Application
        Dim FLog2 As String
        Dim objTestFolder As Object
        Dim objContactFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Dim objUseFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
        Dim objContact As Microsoft.Office.Interop.Outlook.ContactItem
        Dim objCopy As Microsoft.Office.Interop.Outlook.PostItem
        Dim objInspector As Microsoft.Office.Interop.Outlook.Inspector
        Dim objExplorer As Microsoft.Office.Interop.Outlook.Explorer
        Dim objNote As Microsoft.Office.Interop.Outlook.PostItem
        Dim objAtch As Object
        Dim objSender As Object
        Dim strEmail As String
        Dim objRDOMail As Object
        Dim SearchEmail As String
        Dim objRDOContact As Object
        Dim objRDO As Object
        Dim userName As String
        ' Read before error trapping starts; it is used only in the .eml file name built for SMTP
        ' senders.
        userName = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "UserName", "")
        ' From here on every runtime error is passed over and execution continues with the next
        ' statement, so failures show up only as Nothing objects, unchanged variables or the
        ' Err.Number checks after Post and Save.
        On Error Resume Next
        FLog2 = GetSpecialFolderLocation()
        FLog2 = FLog2 + "\FileInboxItems.log"
        ' Deletes the previous log so each run starts a fresh file; if no log exists the error is
        ' ignored.
        Kill(FLog2)
        Dim objRDOFolder As Object
        Dim FolderCount As Long
        Dim Counter As Long
        Dim sqlfilter As String
        Dim strRunDate As String
        Dim oPropertyAccessor As Object
        Dim objItems As Object
        Dim objMail As Microsoft.Office.Interop.Outlook.MailItem
        Dim objPrivateContact As Microsoft.Office.Interop.Outlook.ContactItem
        Dim PostDo As Boolean
        Dim SaveExchangeString As String

        Dim fLog As System.IO.StreamWriter
        ' Opens the log for overwrite rather than append; every early exit below closes it before
        ' leaving.
        fLog = My.Computer.FileSystem.OpenTextFileWriter(FLog2, False)
        fLog.WriteLine("Starting Process FileInboxItems: " & Now())
        ' Outlook and the session object are late bound through CreateObject, and their type names
        ' are logged so a failed creation is visible in the log.
        objOutlook = CreateObject("Outlook.Application")
        Call fLog.WriteLine("Outlook: " & TypeName(objOutlook))
        objRDO = CreateObject("SalesOutlookOMG.RDOSession")
        objRDO.Logon(, , , True, , True)
        fLog.WriteLine("Session: " & TypeName(objRDO))
        ' The run date is stored as text written by Registry.SetValue with Now() at the end of the
        ' previous run, so it contains a time part after a space.
        strRunDate = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", "")
        ' Keeps only the text before the first space, which drops the time part and leaves the
        ' date as written in the current culture.
        strRunDate = Mid(strRunDate, 1, InStr(strRunDate, " ") - 1)
        ' CDate parses with the current culture, the same culture that wrote the value, so the day
        ' and month come back in the right places.
        Dim RunDate As Date = CDate(strRunDate)
        Dim strYear As String = Year(RunDate)
        Dim strMonth As String
        ' Month and day are padded to two digits so the filter gets a fixed MM/DD/YYYY string;
        ' month 3 and day 7 become 03 and 07.
        If Month(RunDate) < 10 Then
            strMonth = "0" & Month(RunDate)
        Else
            strMonth = Month(RunDate)
        End If
        Dim strDay As String
        If DateAndTime.Day(RunDate) < 10 Then
            strDay = "0" & DateAndTime.Day(RunDate)
        Else
            strDay = DateAndTime.Day(RunDate)
        End If
        ' The result is independent of the machine's date format, because the filter text below
        ' always receives month first.
        strRunDate = strMonth & "/" & strDay & "/" & strYear
        fLog.WriteLine("Date: " & strRunDate)
        ' Check if we are going to save Exchange emails
        SaveExchangeString = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")
        objTestFolder = objOutlook.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
        fLog.WriteLine("Inbox: " & TypeName(objTestFolder))

        ' Empty billing information marks a mail not yet filed, since each filed mail gets its
        ' billing information set further down.
        sqlfilter = "@SQL=(""urn:schemas:contacts:billinginformation"" IS NULL OR ""urn:schemas:contacts:billinginformation"" = '')"
        ' Received on or after the start of the last run's day, so mails from that day are visited
        ' again unless already marked.
        sqlfilter = sqlfilter & " AND ""urn:schemas:httpmail:datereceived"" >= '" & strRunDate & "'"
        ' The proptag condition limits the results to plain IPM.Note mails; the loop checks the
        ' message class again before using each item.
        sqlfilter = sqlfilter & " AND ""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Note'"
        ' Restrict returns a filtered collection, and all later access is by index into it.
        objItems = objTestFolder.Items.Restrict(sqlfilter)
        fLog.WriteLine("Items to Search " & objItems.Count)
        fLog.WriteLine("Date: " & strRunDate & " - Items to Search: " & objItems.Count)

        ' The account root is located through GetFolderId and GetStoreID; contact lookup and note
        ' folders all hang below it.
        Dim objFolderAccount As Microsoft.Office.Interop.Outlook.MAPIFolder = objOutlook.Session.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID())
        objContactFolder = objFolderAccount.Folders("Account Contacts")
        objUseFolder = objFolderAccount.Folders("Email")
        ' The Email folder is preferred and Notes is the fallback. The run stops if neither exists
        ' or the folder has no user-defined properties, because the note fields set below would be
        ' missing. Stopping here also leaves the run date unchanged.
        If TypeName(objUseFolder) = "Nothing" Then objUseFolder = objFolderAccount.Folders("Notes")
        If TypeName(objUseFolder) = "Nothing" Then fLog.Close() : Exit Sub
        If objUseFolder.UserDefinedProperties.Count = 0 Then fLog.Close() : Exit Sub
        ' Keeps the chosen default so each loop pass can reset the target after a contact's
        ' private folder replaced it.
        Dim objDefaultFolder As Microsoft.Office.Interop.Outlook.MAPIFolder = objUseFolder

        FolderCount = objItems.Count
        ' Walks from the last index down to 1, so an item that leaves the filtered collection
        ' after being marked cannot shift the indexes still to be visited.
        For Counter = FolderCount To 1 Step -1
            ' Restores the default folder, because the previous item may have switched
            ' objUseFolder to a private or Notes folder.
            objUseFolder = objDefaultFolder
            If objItems.Item(Counter).MessageClass <> "IPM.Note" Then GoTo ThisOneSkip

            ' The session wrapper of the Outlook item is used for every later read and write of
            ' the mail, including SaveAs and the flag updates.
            objRDOMail = objRDO.GetRDOObjectFromOutlookObject(objItems.Item(Counter))
            ' SMTP senders are handled directly; all other sender types fall to the Exchange
            ' branch, which runs only when SaveExchangeEmail is "1".
            If objRDOMail.SenderEmailType = "SMTP" Then
                ' Matches the sender address as a substring of any of three contact properties,
                ' using Like with % on both sides; single quotes are doubled so an address such as
                ' O'Neil keeps the SQL string closed.
                SearchEmail = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(objRDOMail.SenderEmailAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & Replace(objRDOMail.SenderEmailAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & Replace(objRDOMail.SenderEmailAddress, "'", "''") & "%'"
                ' Find returns the first matching item, so when several contacts share the address
                ' only one gets the note.
                objContact = objContactFolder.Items.Find(SearchEmail)
                ' A failed Find leaves Nothing, whose type name is "Nothing", so this also rejects
                ' any match that is not a contact.
                If TypeName(objContact) = "ContactItem" Then
                    Call fLog.WriteLine("Contact Found: " & objContact.FullName & " - Record: " & Counter)
                    ' Resetting before the read matters because a missing user property makes the
                    ' read fail silently and would otherwise keep the previous value; a missing
                    ' property therefore counts as False.
                    PostDo = False
                    PostDo = objContact.UserProperties("Do Not Autofile").Value
                    If PostDo Then
                        Call fLog.WriteLine("Skipping Do Not Autofile : ")
                    Else
                        PostDo = False
                        PostDo = objContact.UserProperties("Private Folder").Value
                        If PostDo Then
                            ' Cleared first so a failed GetFolderFromID leaves Nothing instead of
                            ' the earlier folder, which triggers the Notes fallback below.
                            objUseFolder = Nothing
                            objUseFolder = objOutlook.Session.GetFolderFromID(objContact.UserProperties("PrivateEntryID").Value, objContact.UserProperties("PrivateStoreID").Value)
                            If TypeName(objUseFolder) = "Nothing" Then objUseFolder = objFolderAccount.Folders("Notes")
                        End If
                        ' Compared by name only: a target folder named like the Inbox is replaced
                        ' by Notes so the note does not land among the mails being filed.
                        If objUseFolder.Name = objOutlook.Session.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox).Name Then
                            objUseFolder = objFolderAccount.Folders("Notes")
                        End If
                        ' Creates a post item with this message class in the target folder; the
                        ' user properties set below are expected to exist there, which the earlier
                        ' UserDefinedProperties check guards for the default folder.
                        objNote = objUseFolder.Items.Add("IPM.Post.Note")
                        objNote.UserProperties("AccountID").Value = objContact.UserProperties("AccountID").Value
                        objNote.UserProperties("ContactID").Value = objContact.UserProperties("ContactID").Value
                        objNote.UserProperties("Account Manager").Value = objContact.UserProperties("Account Manager").Value
                        objNote.UserProperties("Team").Value = objContact.UserProperties("Team").Value
                        objNote.UserProperties("Alignment").Value = objContact.UserProperties("Alignment").Value
                        objNote.UserProperties("Account Name").Value = objContact.CompanyName
                        objNote.UserProperties("Contact Name").Value = objContact.FullName
                        objNote.UserProperties("Type").Value = "Email (Received)(STARTUP)"
                        ' Stores the original mail's EntryID so the note can be traced back to its
                        ' source mail.
                        objNote.UserProperties("NoteID").Value = objRDOMail.EntryID
                        objNote.Subject = objRDOMail.Subject
                        objNote.HTMLBody = objRDOMail.HTMLBody
                        objNote.UserProperties("Activity Date").Value = objRDOMail.SentOn
                        objNote.UserProperties("Original Sender").Value = objRDOMail.SenderName
                        objNote.UserProperties("Original Sent Time").Value = objRDOMail.SentOn
                        Dim UserRegKey As Microsoft.Win32.RegistryKey
                        ' CreateSubKey opens the key, or creates it if absent, so GetValue below
                        ' can fall back to an empty default without a missing-key case.
                        UserRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                        Dim OneDrivePath As String = ""
                        OneDrivePath = UserRegKey.GetValue("OneDrivePath", "")
                        UserRegKey.Close()
                        If OneDrivePath <> "" Then
                            ' Names the folder after the account, or after the contact when the
                            ' account name is blank.
                            OneDriveAttachmentsPath = Trim(objNote.UserProperties("Account Name").Value)
                            If OneDriveAttachmentsPath = "" Then OneDriveAttachmentsPath = Trim(objNote.UserProperties("Contact Name").Value)
                            ' Characters that are unsafe in folder names are replaced by spaces.
                            ' The double-space collapse runs once, before most replacements, so
                            ' spaces made later are not merged; "A&B, Inc." becomes "A&B  Inc.",
                            ' then "A&B Inc.", then "A B Inc ", and after Trim and wrapping "\A B
                            ' Inc\".
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "'", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(58), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(92), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(47), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "'", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(44), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "  ", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "?", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "&", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(42), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(13) & Chr(10), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(9), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "#", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "!", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(43), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(124), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(61), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "$", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "@", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(62), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(60), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "`", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(34), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "%", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "~", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, ".", " ")
                            OneDriveAttachmentsPath = Trim(OneDriveAttachmentsPath)
                            OneDriveAttachmentsPath = "\" & OneDriveAttachmentsPath & "\"
                        End If
                        ' Joins the configured root and the account folder; with no root the path
                        ' stays empty.
                        If OneDrivePath <> "" Then OneDrivePath = OneDrivePath & OneDriveAttachmentsPath
                        ' With an empty path the directory calls raise errors that On Error Resume
                        ' Next passes over, and the attachment branch below is taken.
                        If System.IO.Directory.Exists(OneDrivePath) = False Then
                            System.IO.Directory.CreateDirectory(OneDrivePath)
                        End If

                        ' Counts the .eml files already in the account folder; above 49990, for
                        ' example 50000 files, the path is cleared and the mail is attached to the
                        ' note instead.
                        filesize = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count
                        If filesize > 49990 Then OneDrivePath = ""

                        If OneDrivePath <> "" Then
                            Dim OneDriveAttachment As String
                            ' File name is account, "Received", contact, subject, user name and
                            ' sent time joined by hyphens; the sent time's colons and slashes are
                            ' replaced below.
                            OneDriveAttachment = Trim(objNote.UserProperties("Account Name").Value) & "-Received-" & objNote.UserProperties("Contact Name").Value & "-" & objRDOMail.Subject & "-" & userName & "-" & objRDOMail.senton
                            ' Same scheme as the folder name but also clearing parentheses, with
                            ' the dot removed through Chr(46), so only the ".eml" added later
                            ' carries a dot.
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(58), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(92), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(47), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "'", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(44), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(46), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "  ", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "?", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "&", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(42), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(13) & Chr(10), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(9), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "#", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "!", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(43), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(124), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(61), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "$", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "@", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "`", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(34), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "~", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "(", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, ")", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "%", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(62), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(60), " ")
                            ' Caps folder plus file name at 250 characters before ".eml" is added:
                            ' a 60-character path and a 210-character name exceed it by 20, so the
                            ' name is cut to 190 and the full path is 254 characters.
                            If Len(OneDrivePath & OneDriveAttachment) >= 250 Then
                                Dim fsize As Int16
                                fsize = Len(OneDrivePath & OneDriveAttachment) - 250
                                OneDriveAttachment = Mid(OneDriveAttachment, 1, Len(OneDriveAttachment) - fsize)
                            End If
                            ' Saves the whole mail in RFC 822 form as an .eml file through the
                            ' session object.
                            objRDOMail.SaveAs(OneDrivePath & OneDriveAttachment & ".eml", Redemption.rdoSaveAsType.olRFC822)
                            ' Stores the path relative to the OneDrive root, so the note does not
                            ' depend on where the root is on this machine.
                            objNote.UserProperties("OneDriveAttachment").Value = OneDriveAttachmentsPath & OneDriveAttachment & ".eml"
                        Else
                            objAtch = objNote.Attachments
                            ' Embeds the mail itself in the note; type 1 is by value, so the note
                            ' carries a full copy.
                            objAtch.Add(objRDOMail, , 1)
                        End If
                        fLog.WriteLine("Saving Email: " & objContact.FullName & " " & objNote.Subject & " - Record: " & Counter)
                        ' The note is posted before the original is marked. A failed Post is
                        ' logged and the original is left unmarked.
                        Err.Clear()
                        objNote.Post()
                        If Err.Number <> 0 Then Call fLog.WriteLine("Error saving record: " & Err.Description & " - Record: " & Counter) : GoTo ThisOneSkip
                        ' An existing flag is kept; only an unflagged mail is marked complete.
                        If objRDOMail.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olNoFlag Then
                            objRDOMail.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olFlagComplete
                        End If
                        objRDOMail.FlagRequest = "SO-Received eMail Auto Filed"
                        ' Setting billing information is what keeps this mail out of the next
                        ' run's filter.
                        objRDOMail.BillingInformation = "SO Auto Filed (STARTUP)"
                        Err.Clear()
                        fLog.WriteLine("About to save: " & objNote.Subject & " - Record: " & Counter)
                        ' The note is already posted at this point, so a failed save is only
                        ' logged and the mail stays unmarked, to be found and filed again on a
                        ' later run.
                        objRDOMail.Save()
                        If Err.Number <> 0 Then
                            fLog.WriteLine("Error saving record: " & Err.Description & " - Record: " & Counter)
                        End If
                    End If
                Else
                    ' Unmatched senders are logged and left unmarked, so they are searched again
                    ' on each run until a contact appears.
                    fLog.WriteLine("Contact NOT Found: " & objRDOMail.SenderEmailAddress & " - Record: " & Counter)
                End If
            Else
                ' Non-SMTP senders are skipped entirely unless the SaveExchangeEmail setting is
                ' exactly "1".
                If SaveExchangeString <> "1" Then GoTo ThisOneSkip

                objSender = objRDOMail.Sender
                ' Reads the sender's SMTP address from the sender entry, since the stored sender
                ' address is not in SMTP form for these mails.
                strEmail = objRDOMail.Sender.smtpaddress
                ' Joins three buildSearch results, one for each of the Email1Address,
                ' Email2Address and Email3Address fields, with Or.
                SearchEmail = buildSearch(strEmail, "Email1Address") & " Or " & buildSearch(strEmail, "Email2Address") & " Or " & buildSearch(strEmail, "Email3Address")
                objContact = objContactFolder.Items.Find(SearchEmail)
                If TypeName(objContact) = "ContactItem" Then
                    Call fLog.WriteLine("Contact Found: " & objContact.FullName & " - Record: " & Counter)
                    PostDo = False
                    PostDo = objContact.UserProperties("Do Not Autofile").Value
                    ' Unlike the SMTP branch, a Do Not Autofile contact is skipped here without a
                    ' log line.
                    If PostDo Then
                        GoTo ThisOneSkip
                    Else
                        PostDo = False
                        PostDo = objContact.UserProperties("Private Folder").Value
                        If PostDo Then
                            objUseFolder = Nothing
                            objUseFolder = objOutlook.Session.GetFolderFromID(objContact.UserProperties("PrivateEntryID").Value, objContact.UserProperties("PrivateStoreID").Value)
                            If TypeName(objUseFolder) = "Nothing" Then objUseFolder = objFolderAccount.Folders("Notes")
                        End If
                        ' This branch has no Inbox-name check, so a private folder is used as
                        ' returned or replaced only when it cannot be opened.
                        objNote = objUseFolder.Items.Add("IPM.Post.Note")
                        objNote.UserProperties("AccountID").Value = objContact.UserProperties("AccountID").Value
                        objNote.UserProperties("ContactID").Value = objContact.UserProperties("ContactID").Value
                        objNote.UserProperties("Account Manager").Value = objContact.UserProperties("Account Manager").Value
                        objNote.UserProperties("Team").Value = objContact.UserProperties("Team").Value
                        objNote.UserProperties("Alignment").Value = objContact.UserProperties("Alignment").Value
                        objNote.UserProperties("Account Name").Value = objContact.CompanyName
                        objNote.UserProperties("Contact Name").Value = objContact.FullName
                        objNote.UserProperties("Type").Value = "Email (Received)(STARTUP)"
                        objNote.UserProperties("NoteID").Value = objRDOMail.EntryID
                        objNote.Subject = objRDOMail.Subject
                        objNote.HTMLBody = objRDOMail.HTMLBody
                        objNote.UserProperties("Activity Date").Value = objRDOMail.SentOn
                        objNote.UserProperties("Original Sender").Value = objRDOMail.SenderName
                        objNote.UserProperties("Original Sent Time").Value = objRDOMail.SentOn
                        Dim UserRegKey As Microsoft.Win32.RegistryKey
                        UserRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                        Dim OneDrivePath As String = ""
                        OneDrivePath = UserRegKey.GetValue("OneDrivePath", "")
                        UserRegKey.Close()
                        If OneDrivePath <> "" Then
                            OneDriveAttachmentsPath = Trim(objNote.UserProperties("Account Name").Value)
                            If OneDriveAttachmentsPath = "" Then OneDriveAttachmentsPath = Trim(objNote.UserProperties("Contact Name").Value)
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "'", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(58), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(92), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(47), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "'", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(44), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "  ", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "?", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "&", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(42), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(13) & Chr(10), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(9), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "#", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "!", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(43), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(124), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(61), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "$", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "@", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(62), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(60), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "`", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, Chr(34), " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "%", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, "~", " ")
                            OneDriveAttachmentsPath = Replace(OneDriveAttachmentsPath, ".", " ")
                            OneDriveAttachmentsPath = Trim(OneDriveAttachmentsPath)
                            OneDriveAttachmentsPath = "\" & OneDriveAttachmentsPath & "\"
                        End If
                        ' From here the OneDrive handling matches the SMTP branch, apart from the
                        ' file name built below.
                        If OneDrivePath <> "" Then OneDrivePath = OneDrivePath & OneDriveAttachmentsPath
                        If System.IO.Directory.Exists(OneDrivePath) = False Then
                            System.IO.Directory.CreateDirectory(OneDrivePath)
                        End If

                        filesize = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count
                        If filesize > 49990 Then OneDrivePath = ""

                        Dim OneDriveAttachment As String
                        If OneDrivePath <> "" Then
                            ' File name omits the "Received" marker and the user name, and
                            ' converts the sent time with CStr before the same character
                            ' replacement.
                            OneDriveAttachment = Trim(objNote.UserProperties("Account Name").Value) & "-" & objNote.UserProperties("Contact Name").Value & "-" & objRDOMail.Subject & "-" & CStr(objRDOMail.SentOn)
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(58), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(92), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(47), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "'", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(44), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(46), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "  ", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "?", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "&", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(42), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(13) & Chr(10), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(9), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "#", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "!", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(43), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(124), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(61), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "$", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "@", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "`", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(34), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "~", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "(", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, ")", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, "%", " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(62), " ")
                            OneDriveAttachment = Replace(OneDriveAttachment, Chr(60), " ")
                            ' Same 250-character cap as in the SMTP branch.
                            If Len(OneDrivePath & OneDriveAttachment) >= 250 Then
                                Dim fsize As Int16
                                fsize = Len(OneDrivePath & OneDriveAttachment) - 250
                                OneDriveAttachment = Mid(OneDriveAttachment, 1, Len(OneDriveAttachment) - fsize)
                            End If
                            objRDOMail.SaveAs(OneDrivePath & OneDriveAttachment & ".eml", Redemption.rdoSaveAsType.olRFC822)
                            objNote.UserProperties("OneDriveAttachment").Value = OneDriveAttachmentsPath & OneDriveAttachment & ".eml"
                        Else
                            objAtch = objNote.Attachments
                            objAtch.Add(objRDOMail, , 1)
                        End If
                        Err.Clear()
                        fLog.WriteLine("Saving Email: " & objContact.FullName & " " & objNote.Subject & " - Record: " & Counter)
                        ' As in the SMTP branch, the original is marked only after the note posts,
                        ' and a failed post leaves it unmarked for the next run.
                        objNote.Post()
                        If Err.Number <> 0 Then
                            Call fLog.WriteLine("Error saving record: " & Err.Description & " - Record: " & Counter)
                            GoTo ThisOneSkip
                        End If
                        If objRDOMail.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olNoFlag Then
                            objRDOMail.FlagStatus = Microsoft.Office.Interop.Outlook.OlFlagStatus.olFlagComplete
                        End If
                        objRDOMail.FlagRequest = "SO-Received eMail Auto Filed"
                        objRDOMail.BillingInformation = "SO Auto Filed (STARTUP)"
                        Err.Clear()
                        ' A failed save is logged with a different message from the SMTP branch,
                        ' so the two branches can be told apart in the log.
                        objRDOMail.Save()
                        If Err.Number <> 0 Then
                            Call fLog.WriteLine("Email Record Not Updated: " & Err.Description & " - Record: " & Counter)
                        End If
                        objSender = Nothing
                    End If
                Else
                    ' Logs the sender address read through Fields with the
                    ' SCA_PR_SENDER_EMAIL_ADDRESS property tag, because no SMTP address was found.
                    fLog.WriteLine("Contact NOT Found: " & objRDOMail.Fields(SCA_PR_SENDER_EMAIL_ADDRESS) & " - Record: " & Counter)
                End If

            End If
' Reached by every skip and by normal completion; the per-item references are dropped so the next
' pass cannot reuse a stale contact, note or mail.
ThisOneSkip:
            objContact = Nothing
            objAtch = Nothing
            objNote = Nothing
            objRDOMail = Nothing
        Next
        ' Logs the collection's current count, which can differ from the number of items visited
        ' if marked items dropped out of the filter.
        fLog.WriteLine("Ending Process FileInboxItems: " & Now() & " - Records: " & objItems.Count)
        fLog.Close()

        'release resources
        objTestFolder = Nothing
        objItems = Nothing
        objRDO = Nothing
        objAtch = Nothing
        objUseFolder = Nothing
        objNote = Nothing
        objContact = Nothing
        objCopy = Nothing
        objContactFolder = Nothing
        objFolderAccount = Nothing
        ' Written only when the loop finishes, not on the early exits; errors inside the loop do
        ' not stop this, so the next run starts from this moment's date even if some items failed.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", Now())
        oPropertyAccessor = Nothing
        objMail = Nothing
        objRDOContact = Nothing
        objRDOMail = Nothing
        objNote = Nothing
        objContact = Nothing
        objCopy = Nothing
        objContactFolder = Nothing
        objFolderAccount = Nothing
        objInspector = Nothing
        objSender = Nothing
        objExplorer = Nothing
        objRDOFolder = Nothing
        objTestFolder = Nothing
        objItems = Nothing
        objRDO = Nothing
        objPrivateContact = Nothing
        objAtch = Nothing
        objUseFolder = Nothing
    End Sub

End Module
