Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.IO

Partial Module Module1


    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are registry values under the Outlook
    ''' Options key, the default MAPI profile, and the module's helpers GetSpecialFolderLocation,
    ''' GetFolderId, GetStoreID and buildSearch.
    ''' </summary>
    Sub FileSentItems6302023()
        Dim appOutlook
        Dim y As Long, z As Long, a As Long, i As Long
        Dim sSQL As String
        Dim sSenderName As String
        Dim sSenderEmail As String
        Dim oFolder As Outlook.MAPIFolder
        Dim oRecipient
        Dim sFileName As String
        Dim oOwner As Outlook.MAPIFolder
        Dim oContact As Outlook.ContactItem
        Dim oNote As Outlook.PostItem
        Dim nNote As Outlook.PostItem
        Dim objAttachments
        Dim objReviewPane As Outlook.Inspector
        Dim objExplore As Outlook.Explorer
        Dim myEmail
        Dim oItem
        Dim objItem
        Dim objSelection
        Dim oMailItem As Outlook.MailItem
        Dim objMailItem As Outlook.MailItem
        Dim nContact As Outlook.ContactItem
        Dim appOL As Outlook.Application
        Dim appNS As Outlook.NameSpace
        Dim myitems As Outlook.Items
        Dim itmItems As Outlook.Items
        Dim sRecipient As String
        Dim oAccountEmail As String
        Dim oExchangeEmail As String
        Dim bPrivateFolder As Boolean
        Dim oAccountFolder As Outlook.MAPIFolder
        Dim oContactFolder As Outlook.MAPIFolder
        Dim aFolder As Outlook.MAPIFolder
        Dim bEX As Boolean
        Dim oCurrentUser
        Dim xEmailServer As String
        Dim ItemDate As String
        Dim SaveExchangeEmail As String
        Dim TestDate As String
        Dim oPrivateStoreID As Outlook.UserProperty, oPrivateEntryID As Outlook.UserProperty
        Dim OneDrivePath As String
        Dim AcctName As String = ""
        Dim filecount As Double = 0
        ' Every runtime error from here on is swallowed and execution goes on at the next
        ' statement. Failures therefore show only through the later TypeName tests and Err.Number
        ' checks, and an assignment whose right side fails leaves the variable unchanged.
        On Error Resume Next
        ' Log on by using the default profile or existing session (no dialog box).
        appOutlook = CreateObject("Outlook.Application")
        ' Logon with no arguments reuses the default profile or the running session, so no profile
        ' dialog is shown.
        appNS = appOutlook.GetNamespace("MAPI")
        appNS.Logon()


        ' The last run time is stored as a date followed by a space and a time, written by the
        ' Registry.SetValue call at the end of this method.
        ItemDate = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileSentRunDate", "")
        ' Keeps only the text before the first space, which is the date part, so the filter below
        ' starts at midnight of the last run day. If the value has no space, InStr returns 0 and
        ' Mid is given a negative length. The resulting error is swallowed, and the whole stored
        ' value is kept.
        ItemDate = Mid(ItemDate, 1, InStr(ItemDate, " ") - 1)
        ' Controls filing for non-SMTP recipients ("1" enables it). It is also read again per SMTP
        ' recipient below, where "0" skips addresses in the user's own domain.
        SaveExchangeEmail = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")
        oFolder = appNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        ' The first clause keeps only mail whose billing information is empty. Because filed mail
        ' gets a non-empty BillingInformation further down, each message is filed once even though
        ' every run restarts at midnight of the previous run day.
        sSQL = "@SQL=(""urn:schemas:contacts:billinginformation"" IS NULL OR ""urn:schemas:contacts:billinginformation"" = '') AND "
        sSQL = sSQL & """urn:schemas:httpmail:datereceived"" >= '" & ItemDate & " 12:00:00 AM'"
        ' A third clause compares a property with the text IPM.Note. The loop also checks
        ' MessageClass again per item.
        sSQL = sSQL & " AND ""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Note'"
        ' The restricted collection is what the loop walks. Its Count is logged below and sets the
        ' loop's upper bound.
        itmItems = oFolder.Items.Restrict(sSQL)

        sFileName = GetSpecialFolderLocation()
        sFileName = sFileName + "\FileSentItems.log"
        ' Deletes the previous run's log; if the file does not exist, the error is swallowed.
        Kill(sFileName)
        ' Passing False opens the writer in overwrite mode, so the log holds only this run. Every
        ' early exit below closes it explicitly.
        Dim objWriter As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sFileName, False)
        objWriter.WriteLine("Starting Process FileSentItems: " & Now() & " - Records: " & itmItems.Count & " " & ItemDate)
        objWriter.WriteLine("Date: " & ItemDate & " - Items to Search: " & itmItems.Count)

        ' The Account Profiles folder is the parent of the contact folder and of the folders that
        ' receive notes. If the ID lookup fails, oOwner stays Nothing and the folder accesses
        ' below fail silently.
        oOwner = appNS.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID())
        oContactFolder = oOwner.Folders("Account Contacts")
        ' The note folder is Email when present; otherwise Notes is used.
        oAccountFolder = oOwner.Folders("Email")
        If TypeName(oAccountFolder) = "Nothing" Then
            oAccountFolder = oOwner.Folders("Notes")
        End If
        ' With neither folder found, the method leaves without updating FileSentRunDate, so the
        ' next run searches from the same date again.
        If TypeName(oAccountFolder) = "Nothing" Then
            objWriter.Close()
            Exit Sub
        End If
        ' The notes depend on custom properties such as AccountID and Team. A folder that defines
        ' none ends the run, and the stored run date is again left unchanged.
        If oAccountFolder.UserDefinedProperties.Count = 0 Then
            objWriter.Close()
            Exit Sub
        End If
        ' Keeps the base note folder, because the private-folder branch overwrites oAccountFolder
        ' and each recipient must start from the base folder again.
        Dim oDefaultFolder As Outlook.MAPIFolder = oAccountFolder
        i = itmItems.Count
        a = 1
        ' Walks from the last index down to 1. If a filed item drops out of the restricted
        ' collection, the indexes still to be visited are not shifted.
        For y = i To 1 Step -1
            If itmItems.Item(y).MessageClass <> "IPM.Note" Then GoTo NextItem
            ' Only items of normal sensitivity are filed. Private, personal and confidential mail
            ' is left untouched and is not stamped, so it stays in the filter on later runs.
            If itmItems.Item(y).Sensitivity <> Outlook.OlSensitivity.olNormal Then GoTo NextItem
            ' Each item is wrapped in the SafeMailItem object, and all later reads and writes of
            ' recipients, fields, body and flags go through myEmail.
            myEmail = CreateObject("SalesOutlookOMG.SafeMailItem")
            myEmail.Item = itmItems.Item(y)
            ' Reset per message. It makes the Exchange branch run its sender-based lookup at most
            ' once per message, however many Exchange recipients there are.
            bEX = False
            For z = 1 To myEmail.Recipients.Count
                sSQL = ""
                ' Restores the base folder so that a private folder chosen for one recipient does
                ' not carry over to the next.
                oAccountFolder = oDefaultFolder
                sRecipient = myEmail.Recipients(z).Name
                oRecipient = myEmail.Recipients.Item(z).AddressEntry
                ' Branches on the address-entry field whose uppercased value is compared with SMTP
                ' here and with EX in the Case Else path.
                Select Case UCase(oRecipient.Fields(&H3002001E))
                    Case "SMTP"
                        ' For SMTP recipients the recipient address is the lookup key, even though
                        ' the variable is named sSenderName.
                        sSenderName = myEmail.Recipients(z).Address
                        ' A blank address has nothing to search on, so the recipient is logged and
                        ' skipped.
                        If sSenderName = "" Then
                            objWriter.WriteLine("Current email: iS BLANK")
                            GoTo NextRecipient
                        End If
                        If UCase(oRecipient.Fields(&H3002001E)) = "SMTP" Then
                            sSQL = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(sSenderName, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(sSenderName, "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(sSenderName, "'", "''") & "%'"
                            Dim sDomain As String = ""
                            ' Reads the current user's SMTP address to get the user's own mail
                            ' domain.
                            oCurrentUser = CreateObject("SalesOutlookOMG.SafeCurrentUser")
                            sDomain = oCurrentUser.SmtpAddress
                            sDomain = Trim(Mid(sDomain, InStr(1, sDomain, "@") + 1, 100))
                            oCurrentUser = Nothing
                            'Written for SalesOutlook
                            SaveExchangeEmail = ""
                            ' Read again for every SMTP recipient, which overwrites the value read
                            ' at the start of the run.
                            SaveExchangeEmail = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")
                            If SaveExchangeEmail = "0" Then
                                If InStr(1, sSQL, sDomain) > 0 Then
                                    objWriter.WriteLine("Internal email skip out: " & myEmail.Recipients(z).Address)
                                    GoTo NextRecipient
                                End If
                            End If
                            ' Find returns the first contact whose address fields match, or
                            ' Nothing. Only one contact is filed per recipient.
                            oContact = oContactFolder.Items.Find(sSQL)

                            ' TypeName rejects both Nothing and non-contact items, such as
                            ' distribution lists that Find might return.
                            If TypeName(oContact) = "ContactItem" Then
                                objWriter.WriteLine("Contact Found: " & oContact.FullName & " - Record: " & y)
                                ' Presetting False matters under On Error Resume Next. If the
                                ' contact lacks the Do Not Autofile property, the read fails, the
                                ' assignment is skipped, and the flag defaults to not set.
                                bPrivateFolder = False
                                ' A contact marked Do Not Autofile is skipped for this recipient,
                                ' but other recipients of the same mail are still processed.
                                bPrivateFolder = oContact.UserProperties("Do Not Autofile").Value
                                If bPrivateFolder = True Then
                                    GoTo NextRecipient
                                End If
                                ' Reset again for the same reason: a missing Private Folder
                                ' property must read as False.
                                bPrivateFolder = False
                                bPrivateFolder = oContact.UserProperties("Private Folder").Value
                                If bPrivateFolder = True Then
                                    ' The default folder is restored for each recipient. If the
                                    ' lookup fails, the note falls back to Notes.
                                    oAccountFolder = Nothing
                                    ' Assigning Nothing first ensures that a failed lookup leaves
                                    ' Nothing rather than the base folder, so the TypeName test
                                    ' below detects the failure.
                                    oAccountFolder = appNS.GetFolderFromID(oContact.UserProperties("PrivateEntryID").Value, oContact.UserProperties("PrivateStoreID").Value)
                                    If TypeName(oAccountFolder) = "Nothing" Then
                                        oAccountFolder = oOwner.Folders("Notes")
                                    End If
                                End If
                                ' Only this branch applies the rule. A target folder with the same
                                ' display name as the default Inbox is replaced by Notes.
                                If oAccountFolder.Name = appNS.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
                                    oAccountFolder = oOwner.Folders("Notes")
                                End If

                                ' Creates the note in the chosen folder; nothing is stored until
                                ' Post is called below.
                                oNote = oAccountFolder.Items.Add("IPM.Post.Note")
                                ' The note copies five identifying properties from the contact.
                                ' Properties missing on either item fail silently and are left
                                ' unset.
                                oNote.UserProperties("AccountID").Value = oContact.UserProperties("AccountID").Value
                                oNote.UserProperties("ContactID").Value = oContact.UserProperties("ContactID").Value
                                oNote.UserProperties("Account Manager").Value = oContact.UserProperties("Account Manager").Value
                                oNote.UserProperties("Team").Value = oContact.UserProperties("Team").Value
                                oNote.UserProperties("Alignment").Value = oContact.UserProperties("Alignment").Value
                                oNote.UserProperties("Account Name").Value = oContact.CompanyName
                                oNote.UserProperties("Contact Name").Value = oContact.FullName
                                ' Type and the billing stamp below both carry STARTUP, which marks
                                ' notes and mail filed by this batch run.
                                oNote.UserProperties("Type").Value = "Email (Sent)(STARTUP)"
                                ' The mail's EntryID links the note back to its source message.
                                oNote.UserProperties("NoteID").Value = myEmail.EntryID
                                oNote.Subject = myEmail.Subject
                                ' The body is prefixed with two blank lines.
                                oNote.Body = vbNewLine & vbNewLine & myEmail.Body
                                oNote.UserProperties("Activity Date").Value = myEmail.SentOn
                                oNote.UserProperties("Original Sender").Value = myEmail.SenderName
                                oNote.UserProperties("Original Sent Time").Value = myEmail.SentOn

                                Dim CloudStorageRegistry As Microsoft.Win32.RegistryKey
                                ' CreateSubKey opens the key, or creates it if absent, so GetValue
                                ' returns the default empty string when no cloud path is
                                ' configured.
                                CloudStorageRegistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                                Dim CloudDrive As String = ""
                                ' An empty OneDrivePath means no file export; the mail is attached
                                ' to the note instead.
                                CloudDrive = CloudStorageRegistry.GetValue("OneDrivePath", "")
                                CloudStorageRegistry.Close()
                                If CloudDrive <> "" Then
                                    ' Falls back to the contact's name when the contact has no
                                    ' company name.
                                    AcctName = Trim(oNote.UserProperties("Account Name").Value)
                                    If AcctName = "" Then AcctName = Trim(oNote.UserProperties("Contact Name").Value)
                                    ' Each listed character becomes a space so the name can be
                                    ' used as a folder name.
                                    AcctName = Replace(AcctName, "'", " ")
                                    AcctName = Replace(AcctName, ":", " ")
                                    AcctName = Replace(AcctName, "\", " ")
                                    AcctName = Replace(AcctName, "/", " ")
                                    AcctName = Replace(AcctName, "'", " ")
                                    AcctName = Replace(AcctName, ",", " ")
                                    ' The double-space collapse runs once and before most
                                    ' replacements, so spaces they add remain. For Smith & Co.,
                                    ' Inc. the steps give \Smith   Co  Inc\ after trimming and
                                    ' wrapping.
                                    AcctName = Replace(AcctName, "  ", " ")
                                    AcctName = Replace(AcctName, "?", " ")
                                    AcctName = Replace(AcctName, "&", " ")
                                    AcctName = Replace(AcctName, "*", " ")
                                    AcctName = Replace(AcctName, vbNewLine, " ")
                                    AcctName = Replace(AcctName, vbTab, " ")
                                    AcctName = Replace(AcctName, "#", " ")
                                    AcctName = Replace(AcctName, "!", " ")
                                    AcctName = Replace(AcctName, "+", " ")
                                    AcctName = Replace(AcctName, "|", " ")
                                    AcctName = Replace(AcctName, "=", " ")
                                    AcctName = Replace(AcctName, "$", " ")
                                    AcctName = Replace(AcctName, "@", " ")
                                    AcctName = Replace(AcctName, ">", " ")
                                    AcctName = Replace(AcctName, "<", " ")
                                    AcctName = Replace(AcctName, "`", " ")
                                    AcctName = Replace(AcctName, """", " ")
                                    AcctName = Replace(AcctName, "%", " ")
                                    AcctName = Replace(AcctName, "~", " ")
                                    AcctName = Replace(AcctName, ".", " ")
                                    AcctName = Trim(AcctName)
                                    ' The leading and trailing backslashes let the name be
                                    ' appended straight to OneDrivePath, and the same string
                                    ' begins the relative path stored on the note.
                                    AcctName = "\" & AcctName & "\"
                                End If
                                ' AcctName persists across recipients. It is only assigned while a
                                ' cloud path is set, and this append happens only in that case.
                                If CloudDrive <> "" Then CloudDrive = CloudDrive & AcctName

                                ' Creates the per-account folder on first use. With an empty path
                                ' both calls fail and the errors are swallowed.
                                If Not System.IO.Directory.Exists(CloudDrive) Then
                                    System.IO.Directory.CreateDirectory(CloudDrive)
                                End If

                                ' Counts existing .eml files in the account folder. If GetFiles
                                ' fails, filecount keeps its value from the previous filing.
                                filecount = System.IO.Directory.GetFiles(CloudDrive, "*.eml").Count()
                                ' Above 49990 files the folder is treated as full. The path is
                                ' cleared so that this mail is attached to the note instead.
                                If filecount > 49990 Then
                                    CloudDrive = ""
                                End If

                                If CloudDrive <> "" Then
                                    Dim FileSave As String
                                    ' The file name is built from the account name, -Sent-, the
                                    ' contact name, the subject and the received time. It is then
                                    ' stripped of characters that cannot appear in a file name;
                                    ' the time's colons and slashes become spaces.
                                    FileSave = Trim(oNote.UserProperties("Account Name").Value) &
                                        "-Sent-" & oNote.UserProperties("Contact Name").Value &
                                        "-" & myEmail.Subject & "-" & CStr(myEmail.ReceivedTime)

                                    ' The list differs from the folder-name list: it also replaces
                                    ' parentheses, and here the dot is replaced before the
                                    ' double-space collapse.
                                    FileSave = Replace(FileSave, ":", " ")
                                    FileSave = Replace(FileSave, "\", " ")
                                    FileSave = Replace(FileSave, "/", " ")
                                    FileSave = Replace(FileSave, "'", " ")
                                    FileSave = Replace(FileSave, ",", " ")
                                    FileSave = Replace(FileSave, ".", " ")
                                    FileSave = Replace(FileSave, "  ", " ")
                                    FileSave = Replace(FileSave, "?", " ")
                                    FileSave = Replace(FileSave, "&", " ")
                                    FileSave = Replace(FileSave, "*", " ")
                                    FileSave = Replace(FileSave, vbNewLine, " ")
                                    FileSave = Replace(FileSave, vbTab, " ")
                                    FileSave = Replace(FileSave, "#", " ")
                                    FileSave = Replace(FileSave, "!", " ")
                                    FileSave = Replace(FileSave, "+", " ")
                                    FileSave = Replace(FileSave, "|", " ")
                                    FileSave = Replace(FileSave, "=", " ")
                                    FileSave = Replace(FileSave, "$", " ")
                                    FileSave = Replace(FileSave, "@", " ")
                                    FileSave = Replace(FileSave, "`", " ")
                                    FileSave = Replace(FileSave, """", " ")
                                    FileSave = Replace(FileSave, "~", " ")
                                    FileSave = Replace(FileSave, "(", " ")
                                    FileSave = Replace(FileSave, ")", " ")

                                    ' Trims the file name so that CloudDrive plus FileSave is
                                    ' exactly 250 characters. For example, a 60-character folder
                                    ' and a 210-character name give 270, At becomes 20, and the
                                    ' name is cut to 190. The separator and .eml added at save
                                    ' time bring the full path to 255.
                                    If Len(CloudDrive & FileSave) >= 250 Then
                                        Dim At As Int16
                                        At = Len(CloudDrive & FileSave) - 250
                                        FileSave = Mid(FileSave, 1, Len(FileSave) - At)
                                    End If

                                    Err.Clear()
                                    ' Saves the mail in RFC 822 (.eml) format. Err is cleared
                                    ' first so that the following check sees only this call's
                                    ' error.
                                    myEmail.SaveAs(CloudDrive & "\" & FileSave & ".eml", Redemption.rdoSaveAsType.olRFC822)
                                    ' A failed export falls back to attaching the mail to the
                                    ' note, so the note still carries the message.
                                    If Err.Number <> 0 Then
                                        objWriter.WriteLine("Error saving email file: " & Err.Description & " - Record: " & y)
                                        objAttachments = oNote.Attachments
                                        objAttachments.Add(myEmail, , 1)
                                    Else
                                        ' Stores the path relative to OneDrivePath, beginning with
                                        ' the account folder, so a reader can rebuild the full
                                        ' location.
                                        oNote.UserProperties("OneDriveAttachment").Value = AcctName & FileSave & ".eml"
                                    End If
                                Else
                                    ' Add the existing mail item as an attachment.
                                    objAttachments = oNote.Attachments
                                    objAttachments.Add(myEmail, , 1)
                                End If

                                ' Cleared so that the Post check below reflects only the Post
                                ' call.
                                Err.Clear()
                                objWriter.WriteLine("Saving Email: " & oContact.FullName & " " & oNote.Subject & " - Record: " & y)
                                ' Post saves the note into its folder.
                                oNote.Post()
                                ' If the note cannot be posted, the mail is not flagged or
                                ' stamped. It keeps empty billing information and stays in the
                                ' filter for the next run.
                                If Err.Number <> 0 Then
                                    objWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & y)
                                    GoTo NextRecipient
                                End If
                                ' Only unflagged mail is marked complete, so a flag the user set
                                ' is kept.
                                If myEmail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                                    myEmail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                                End If
                                myEmail.FlagRequest = "SO-Sent eMail Auto Filed"
                                ' This stamp is what removes the message from the restriction
                                ' filter on later runs.
                                myEmail.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                                Err.Clear()
                                ' Save commits the flag and billing changes to the message; a
                                ' failure is logged but does not undo the posted note.
                                myEmail.Save()
                                If Err.Number <> 0 Then objWriter.WriteLine("Error updating email: " & Err.Description & " - Record: " & y)
                            Else 'Contact search failed email account
                                ' No contact matched this address; the recipient is logged and
                                ' nothing is created.
                                objWriter.WriteLine("Contact NOT Found: " & sSenderName & " - Record: " & y)
                            End If
                        Else
                            ' This path takes its search values from the message sender rather
                            ' than from the recipient.
                            oRecipient = myEmail.Sender
                            sSenderName = Trim(oRecipient.Fields(&H39FE001E))
                            xEmailServer = Trim(oRecipient.Fields(&H3003001E))
                            ' Combines buildSearch filters over the three contact email fields
                            ' with Or, using the trimmed field values read from the sender's
                            ' entry.
                            sSQL = buildSearch(sSenderName, "Email1Address") & " Or " & buildSearch(sSenderName, "Email2Address") & " Or " & buildSearch(sSenderName, "Email3Address")
                            ' A second address value, when present, adds three more alternatives
                            ' to the same filter.
                            If xEmailServer <> "" Then sSQL = sSQL & " Or " & buildSearch(xEmailServer, "Email1Address") & " Or " & buildSearch(xEmailServer, "Email2Address") & " Or " & buildSearch(xEmailServer, "Email3Address")
                            oContact = oContactFolder.Items.Find(sSQL)
                            If TypeName(oContact) = "ContactItem" Then
                                objWriter.WriteLine("Contact Found: " & oContact.FullName & " - Record: " & y)

                                bPrivateFolder = False
                                bPrivateFolder = oContact.UserProperties("Do Not Autofile").Value
                                If bPrivateFolder = True Then
                                    GoTo NextRecipient
                                End If
                                bPrivateFolder = False
                                bPrivateFolder = oContact.UserProperties("Private Folder").Value
                                ' Private-folder handling matches the SMTP branch, but no
                                ' Inbox-name substitution follows.
                                If bPrivateFolder = True Then
                                    oAccountFolder = Nothing
                                    oAccountFolder = appNS.GetFolderFromID(oContact.UserProperties("PrivateEntryID").Value, oContact.UserProperties("PrivateStoreID").Value)
                                    If TypeName(oAccountFolder) = "Nothing" Then
                                        oAccountFolder = oOwner.Folders("Notes")
                                    End If
                                End If

                                ' Note creation and property copying repeat the SMTP branch.
                                oNote = oAccountFolder.Items.Add("IPM.Post.Note")
                                oNote.UserProperties("AccountID").Value = oContact.UserProperties("AccountID").Value
                                oNote.UserProperties("ContactID").Value = oContact.UserProperties("ContactID").Value
                                oNote.UserProperties("Account Manager").Value = oContact.UserProperties("Account Manager").Value
                                oNote.UserProperties("Team").Value = oContact.UserProperties("Team").Value
                                oNote.UserProperties("Alignment").Value = oContact.UserProperties("Alignment").Value
                                oNote.UserProperties("Account Name").Value = oContact.CompanyName
                                oNote.UserProperties("Contact Name").Value = oContact.FullName
                                oNote.UserProperties("Type").Value = "Email (Sent)(STARTUP)"
                                oNote.UserProperties("NoteID").Value = myEmail.EntryID
                                oNote.Subject = myEmail.Subject
                                oNote.Body = vbNewLine & vbNewLine & myEmail.Body
                                oNote.UserProperties("Activity Date").Value = myEmail.SentOn
                                oNote.UserProperties("Original Sender").Value = myEmail.SenderName
                                oNote.UserProperties("Original Sent Time").Value = myEmail.SentOn

                                Dim CloudStorageRegistry As Microsoft.Win32.RegistryKey
                                CloudStorageRegistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                                Dim CloudDrive As String = ""
                                ' The registry key is not closed after this read, unlike in the
                                ' SMTP branch.
                                CloudDrive = CloudStorageRegistry.GetValue("OneDrivePath", "")
                                If CloudDrive <> "" Then
                                    AcctName = Trim(oNote.UserProperties("Account Name").Value)
                                    If AcctName = "" Then AcctName = Trim(oNote.UserProperties("Contact Name").Value)
                                    AcctName = Replace(AcctName, "'", " ")
                                    AcctName = Replace(AcctName, ":", " ")
                                    AcctName = Replace(AcctName, "\", " ")
                                    AcctName = Replace(AcctName, "/", " ")
                                    AcctName = Replace(AcctName, "'", " ")
                                    AcctName = Replace(AcctName, ",", " ")
                                    AcctName = Replace(AcctName, "  ", " ")
                                    AcctName = Replace(AcctName, "?", " ")
                                    AcctName = Replace(AcctName, "&", " ")
                                    AcctName = Replace(AcctName, "*", " ")
                                    AcctName = Replace(AcctName, vbNewLine, " ")
                                    AcctName = Replace(AcctName, vbTab, " ")
                                    AcctName = Replace(AcctName, "#", " ")
                                    AcctName = Replace(AcctName, "!", " ")
                                    AcctName = Replace(AcctName, "+", " ")
                                    AcctName = Replace(AcctName, "|", " ")
                                    AcctName = Replace(AcctName, "=", " ")
                                    AcctName = Replace(AcctName, "$", " ")
                                    AcctName = Replace(AcctName, "@", " ")
                                    AcctName = Replace(AcctName, ">", " ")
                                    AcctName = Replace(AcctName, "<", " ")
                                    AcctName = Replace(AcctName, "`", " ")
                                    AcctName = Replace(AcctName, """", " ")
                                    AcctName = Replace(AcctName, "%", " ")
                                    AcctName = Replace(AcctName, "~", " ")
                                    AcctName = Replace(AcctName, ".", " ")
                                    AcctName = Trim(AcctName)
                                    AcctName = "\" & AcctName & "\"
                                End If
                                ' Folder creation, the 49990-file limit and name cleaning follow
                                ' the same rules as in the SMTP branch.
                                If CloudDrive <> "" Then CloudDrive = CloudDrive & AcctName
                                If Not System.IO.Directory.Exists(CloudDrive) Then
                                    System.IO.Directory.CreateDirectory(CloudDrive)
                                End If

                                filecount = System.IO.Directory.GetFiles(CloudDrive, "*.eml").Count()
                                If filecount > 49990 Then
                                    CloudDrive = ""
                                End If

                                If CloudDrive <> "" Then
                                    Dim FileSave As String
                                    ' This name uses SentOn where the SMTP branch uses
                                    ' ReceivedTime.
                                    FileSave = Trim(oNote.UserProperties("Account Name").Value) &
                                            "-Sent-" & oNote.UserProperties("Contact Name").Value &
                                            "-" & myEmail.Subject & "-" & CStr(myEmail.SentOn)

                                    FileSave = Replace(FileSave, ":", " ")
                                    FileSave = Replace(FileSave, "\", " ")
                                    FileSave = Replace(FileSave, "/", " ")
                                    FileSave = Replace(FileSave, "'", " ")
                                    FileSave = Replace(FileSave, ",", " ")
                                    FileSave = Replace(FileSave, ".", " ")
                                    FileSave = Replace(FileSave, "  ", " ")
                                    FileSave = Replace(FileSave, "?", " ")
                                    FileSave = Replace(FileSave, "&", " ")
                                    FileSave = Replace(FileSave, "*", " ")
                                    FileSave = Replace(FileSave, vbNewLine, " ")
                                    FileSave = Replace(FileSave, vbTab, " ")
                                    FileSave = Replace(FileSave, "#", " ")
                                    FileSave = Replace(FileSave, "!", " ")
                                    FileSave = Replace(FileSave, "+", " ")
                                    FileSave = Replace(FileSave, "|", " ")
                                    FileSave = Replace(FileSave, "=", " ")
                                    FileSave = Replace(FileSave, "$", " ")
                                    FileSave = Replace(FileSave, "@", " ")
                                    FileSave = Replace(FileSave, "`", " ")
                                    FileSave = Replace(FileSave, """", " ")
                                    FileSave = Replace(FileSave, "~", " ")
                                    FileSave = Replace(FileSave, "(", " ")
                                    FileSave = Replace(FileSave, ")", " ")

                                    ' Same truncation to 250 characters of folder plus file name.
                                    If Len(CloudDrive & FileSave) >= 250 Then
                                        Dim At As Int16
                                        At = Len(CloudDrive & FileSave) - 250
                                        FileSave = Mid(FileSave, 1, Len(FileSave) - At)
                                    End If

                                    Err.Clear()
                                    ' The save, the attachment fallback and the relative-path
                                    ' property work as in the SMTP branch.
                                    myEmail.SaveAs(CloudDrive & "\" & FileSave & ".eml", Redemption.rdoSaveAsType.olRFC822)
                                    If Err.Number <> 0 Then
                                        objWriter.WriteLine("Error saving email file: " & Err.Description & " - Record: " & y)
                                        objAttachments = oNote.Attachments
                                        objAttachments.Add(myEmail, , 1)
                                    Else
                                        oNote.UserProperties("OneDriveAttachment").Value = AcctName & FileSave & ".eml"
                                    End If
                                Else
                                    ' Add the existing mail item as an attachment.
                                    objAttachments = oNote.Attachments
                                    objAttachments.Add(myEmail, , 1)
                                End If

                                Err.Clear()
                                objWriter.WriteLine("Saving Email: " & oContact.FullName & " " & oNote.Subject & " - Record: " & y)
                                oNote.Post()
                                If Err.Number <> 0 Then
                                    objWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & y)
                                    GoTo NextRecipient
                                End If
                                If myEmail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                                    myEmail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                                End If
                                myEmail.FlagRequest = "SO-Sent eMail Auto Filed"
                                myEmail.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                                ' Unlike the SMTP branch, a failed save is not logged here.
                                myEmail.Save()
                                oRecipient = Nothing
                            Else 'Contact search failed internal mail system
                                objWriter.WriteLine("Contact NOT Found: " & sSenderName & " - Record: " & y)
                            End If
                        End If
                    ' Handles every address type other than SMTP, but only when the Exchange
                    ' setting is "1".
                    Case Else
                        If SaveExchangeEmail <> "1" Then GoTo NextRecipient
                        ' Proceeds when either the recipient's address type or the message's
                        ' sender address type is EX.
                        If UCase(oRecipient.Fields(&H3002001E)) = "EX" Or UCase(myEmail.Fields(SCA_PR_SENDER_ADDRTYPE)) = "EX" Then
                            sSenderName = Trim(oRecipient.Fields(&H39FE001E))
                            xEmailServer = Trim(oRecipient.Fields(&H3003001E))
                            ' A recipient without the tested address value is skipped before bEX
                            ' is set, so a later recipient can still trigger the lookup.
                            If sSenderName = "" Then
                                GoTo NextRecipient
                            End If
                            ' The lookup below depends only on the sender, so it runs once per
                            ' message. Later Exchange recipients of the same message are skipped.
                            If bEX Then GoTo NextRecipient
                            bEX = True
                            ' Replaces the recipient with the message sender; the contact search
                            ' uses the sender's two address values.
                            oRecipient = myEmail.Sender
                            sSenderName = Trim(oRecipient.Fields(&H39FE001E))
                            xEmailServer = Trim(oRecipient.Fields(&H3003001E))
                            ' The filter is built as in the sender path above, across the three
                            ' email fields.
                            sSQL = buildSearch(sSenderName, "Email1Address") & " Or " & buildSearch(sSenderName, "Email2Address") & " Or " & buildSearch(sSenderName, "Email3Address")
                            If xEmailServer <> "" Then sSQL = sSQL & " Or " & buildSearch(xEmailServer, "Email1Address") & " Or " & buildSearch(xEmailServer, "Email2Address") & " Or " & buildSearch(xEmailServer, "Email3Address")
                            oContact = oContactFolder.Items.Find(sSQL)
                            ' As elsewhere, only a real ContactItem leads to filing.
                            If TypeName(oContact) = "ContactItem" Then
                                objWriter.WriteLine("Contact Found: " & oContact.FullName & " - Record: " & y)

                                bPrivateFolder = False
                                ' Do Not Autofile is still honoured here, with the same False
                                ' default when the property is missing.
                                bPrivateFolder = oContact.UserProperties("Do Not Autofile").Value
                                If bPrivateFolder = True Then
                                    GoTo NextRecipient
                                End If
                                ' This branch does not read Private Folder. The
                                ' note goes to the default folder.
                                oNote = oAccountFolder.Items.Add("IPM.Post.Note")
                                ' The copied properties and the Type text are the same as in the
                                ' other branches.
                                oNote.UserProperties("AccountID").Value = oContact.UserProperties("AccountID").Value
                                oNote.UserProperties("ContactID").Value = oContact.UserProperties("ContactID").Value
                                oNote.UserProperties("Account Manager").Value = oContact.UserProperties("Account Manager").Value
                                oNote.UserProperties("Team").Value = oContact.UserProperties("Team").Value
                                oNote.UserProperties("Alignment").Value = oContact.UserProperties("Alignment").Value
                                oNote.UserProperties("Account Name").Value = oContact.CompanyName
                                oNote.UserProperties("Contact Name").Value = oContact.FullName
                                oNote.UserProperties("Type").Value = "Email (Sent)(STARTUP)"
                                oNote.UserProperties("NoteID").Value = myEmail.EntryID
                                oNote.Subject = myEmail.Subject
                                oNote.Body = vbNewLine & vbNewLine & myEmail.Body
                                oNote.UserProperties("Activity Date").Value = myEmail.SentOn
                                oNote.UserProperties("Original Sender").Value = myEmail.SenderName
                                oNote.UserProperties("Original Sent Time").Value = myEmail.SentOn

                                Dim CloudStorageRegistry As Microsoft.Win32.RegistryKey
                                CloudStorageRegistry = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                                Dim CloudDrive As String = ""
                                CloudDrive = CloudStorageRegistry.GetValue("OneDrivePath", "")
                                If CloudDrive <> "" Then
                                    AcctName = Trim(oNote.UserProperties("Account Name").Value)
                                    If AcctName = "" Then AcctName = Trim(oNote.UserProperties("Contact Name").Value)
                                    AcctName = Replace(AcctName, "'", " ")
                                    AcctName = Replace(AcctName, ":", " ")
                                    AcctName = Replace(AcctName, "\", " ")
                                    AcctName = Replace(AcctName, "/", " ")
                                    AcctName = Replace(AcctName, "'", " ")
                                    AcctName = Replace(AcctName, ",", " ")
                                    AcctName = Replace(AcctName, "  ", " ")
                                    AcctName = Replace(AcctName, "?", " ")
                                    AcctName = Replace(AcctName, "&", " ")
                                    AcctName = Replace(AcctName, "*", " ")
                                    AcctName = Replace(AcctName, vbNewLine, " ")
                                    AcctName = Replace(AcctName, vbTab, " ")
                                    AcctName = Replace(AcctName, "#", " ")
                                    AcctName = Replace(AcctName, "!", " ")
                                    AcctName = Replace(AcctName, "+", " ")
                                    AcctName = Replace(AcctName, "|", " ")
                                    AcctName = Replace(AcctName, "=", " ")
                                    AcctName = Replace(AcctName, "$", " ")
                                    AcctName = Replace(AcctName, "@", " ")
                                    AcctName = Replace(AcctName, ">", " ")
                                    AcctName = Replace(AcctName, "<", " ")
                                    AcctName = Replace(AcctName, "`", " ")
                                    AcctName = Replace(AcctName, """", " ")
                                    AcctName = Replace(AcctName, "%", " ")
                                    AcctName = Replace(AcctName, "~", " ")
                                    AcctName = Replace(AcctName, ".", " ")
                                    AcctName = Trim(AcctName)
                                    AcctName = "\" & AcctName & "\"
                                End If
                                If CloudDrive <> "" Then CloudDrive = CloudDrive & AcctName
                                If Not System.IO.Directory.Exists(CloudDrive) Then
                                    System.IO.Directory.CreateDirectory(CloudDrive)
                                End If

                                filecount = System.IO.Directory.GetFiles(CloudDrive, "*.eml").Count()
                                If filecount > 49990 Then
                                    CloudDrive = ""
                                End If

                                If CloudDrive <> "" Then
                                    Dim FileSave As String
                                    ' This name has no -Sent- marker and uses SentOn.
                                    FileSave = Trim(oNote.UserProperties("Account Name").Value) &
                                            "-" & oNote.UserProperties("Contact Name").Value &
                                            "-" & myEmail.Subject & "-" & CStr(myEmail.SentOn)

                                    ' Same cleaning list as the other branches; the colon
                                    ' replacement is repeated.
                                    FileSave = Replace(FileSave, ":", " ")
                                    FileSave = Replace(FileSave, ":", " ")
                                    FileSave = Replace(FileSave, "\", " ")
                                    FileSave = Replace(FileSave, "/", " ")
                                    FileSave = Replace(FileSave, "'", " ")
                                    FileSave = Replace(FileSave, ",", " ")
                                    FileSave = Replace(FileSave, ".", " ")
                                    FileSave = Replace(FileSave, "  ", " ")
                                    FileSave = Replace(FileSave, "?", " ")
                                    FileSave = Replace(FileSave, "&", " ")
                                    FileSave = Replace(FileSave, "*", " ")
                                    FileSave = Replace(FileSave, vbNewLine, " ")
                                    FileSave = Replace(FileSave, vbTab, " ")
                                    FileSave = Replace(FileSave, "#", " ")
                                    FileSave = Replace(FileSave, "!", " ")
                                    FileSave = Replace(FileSave, "+", " ")
                                    FileSave = Replace(FileSave, "|", " ")
                                    FileSave = Replace(FileSave, "=", " ")
                                    FileSave = Replace(FileSave, "$", " ")
                                    FileSave = Replace(FileSave, "@", " ")
                                    FileSave = Replace(FileSave, "`", " ")
                                    FileSave = Replace(FileSave, """", " ")
                                    FileSave = Replace(FileSave, "~", " ")
                                    FileSave = Replace(FileSave, "(", " ")
                                    FileSave = Replace(FileSave, ")", " ")

                                    ' Same 250-character limit on folder plus file name.
                                    If Len(CloudDrive & FileSave) >= 250 Then
                                        Dim At As Int16
                                        At = Len(CloudDrive & FileSave) - 250
                                        FileSave = Mid(FileSave, 1, Len(FileSave) - At)
                                    End If

                                    Err.Clear()
                                    ' This path joins CloudDrive and the name with no separator.
                                    ' Because CloudDrive already ends with AcctName's trailing
                                    ' backslash, the file lands inside the account folder.
                                    myEmail.SaveAs(CloudDrive & FileSave & ".eml", Redemption.rdoSaveAsType.olRFC822)
                                    If Err.Number <> 0 Then
                                        objWriter.WriteLine("Error saving email file: " & Err.Description & " - Record: " & y)
                                        objAttachments = oNote.Attachments
                                        objAttachments.Add(myEmail, , 1)
                                    Else
                                        ' Stores the same relative form as the other branches.
                                        oNote.UserProperties("OneDriveAttachment").Value = AcctName & FileSave & ".eml"
                                    End If
                                Else
                                    ' Add the existing mail item as an attachment.
                                    objAttachments = oNote.Attachments
                                    objAttachments.Add(myEmail, , 1)
                                End If

                                Err.Clear()
                                objWriter.WriteLine("Saving Email: " & oContact.FullName & " " & oNote.Subject & " - Record: " & y)
                                oNote.Post()
                                If Err.Number <> 0 Then
                                    objWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & y)
                                    GoTo NextRecipient
                                End If
                                ' Flag and stamp rules match the SMTP branch; as in the sender
                                ' path, a Save failure is not logged.
                                If myEmail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                                    myEmail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                                End If
                                myEmail.FlagRequest = "SO-Sent eMail Auto Filed"
                                myEmail.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                                myEmail.Save()
                                oRecipient = Nothing
                            Else 'Contact search failed internal mail system
                                objWriter.WriteLine("Contact NOT Found: " & sSenderName & " - Record: " & y)
                            End If
                        End If
                End Select
                ' Releases this recipient's objects after a branch runs to its end. A GoTo
                ' NextRecipient jumps past these lines.
                oContact = Nothing
                objAttachments = Nothing
                oNote = Nothing
NextRecipient:
            Next
NextItem:
            ' Releases the per-message objects, including the SafeMailItem wrapper, before the
            ' next item.
            oContact = Nothing
            objAttachments = Nothing
            oNote = Nothing
            myEmail = Nothing
            ' Lets the application process pending window messages between items during a long
            ' run.
            Application.DoEvents()
            ' Counts processed items.
            a = a + 1
        Next
        ' The final count is read from the restricted collection again and may differ from the
        ' starting count in the log.
        objWriter.WriteLine("Ending Process FileSentItems: " & Now() & " - Records: " & itmItems.Count)
        aFolder = Nothing
        myitems = Nothing
        itmItems = Nothing
        oFolder = Nothing
        ' Ends the MAPI session started by Logon at the top of the method.
        appNS.Logoff()
        appNS = Nothing
        objAttachments = Nothing
        oAccountFolder = Nothing
        oNote = Nothing
        oContact = Nothing
        nNote = Nothing
        oContactFolder = Nothing
        oOwner = Nothing
        ' The log must be closed before the method ends; later writes would fail silently.
        objWriter.Close()
        ' Records this run's time. The next run reads only its date part and searches from
        ' midnight of that day. This line runs only when the loop finishes; the early exits above
        ' do not reach it.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileSentRunDate", Now())
        ' The remaining assignments release the COM references held in local variables.
        oItem = Nothing
        objMailItem = Nothing
        objSelection = Nothing
        myEmail = Nothing
        oMailItem = Nothing
        oNote = Nothing
        oContact = Nothing
        nNote = Nothing
        oContactFolder = Nothing
        oOwner = Nothing
        objReviewPane = Nothing
        oRecipient = Nothing
        objExplore = Nothing
        objItem = Nothing
        aFolder = Nothing
        myitems = Nothing
        itmItems = Nothing
        oFolder = Nothing
        appNS.Logoff()
        appNS = Nothing
        nContact = Nothing
        objAttachments = Nothing
        oAccountFolder = Nothing
    End Sub
End Module
