' Files read Inbox messages received since the day of the last run into post items linked to
' account contacts, and logs its progress to FileInboxItems.log. It reads settings from the
' SalesOutlook registry key and restricts the Inbox to read notes with empty BillingInformation.
' It walks the matches, wraps each in a SafeMailItem and looks up the sender in the "Account
' Contacts" folder under "Account Profiles". For each contact found, it creates a post in the
' contact's folder, stores the message as an .eml file or attachment, and then marks the original
' so later runs skip it. GetFolderId, GetStoreID, GetSpecialFolderLocation and buildSearch come
' from elsewhere in Module1, and the run ends by saving the current time as FileInboxRunDate.
Imports System.Math
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop


Partial Module Module1

    ''' <summary>
    ''' Takes no arguments and keeps all state in locals, so each call opens its own MAPI session,
    ''' log file and folder references and releases them before it returns.
    ''' </summary>
    Public Sub FileInboxItemsRDOSESSION()

        Dim logLine As String
        Dim strPath As String
        Dim runDate As String
        Dim contactFlag As Boolean
        Dim saveExchangeEmail As String
        Dim UserName As String
        Dim numatt As Double
        Dim attlist As String
        Dim oApp As Object
        Dim oOlkPFolder As Outlook.MAPIFolder
        Dim oOlkCFolder As Outlook.MAPIFolder
        Dim oOlkEFolder As Outlook.MAPIFolder
        Dim contactItem As Outlook.ContactItem
        Dim detailItem As Outlook.PostItem
        Dim item As Object
        Dim myInspector As Outlook.Inspector
        Dim myExplorer As Outlook.Explorer
        Dim myItem As Object
        Dim myMailItem As Outlook.MailItem
        Dim pstDetailItem As Outlook.PostItem
        Dim changeItem As Object
        Dim oRecip As Object
        Dim oSender As Object
        Dim strEmail1Address As String
        Dim strSenderEmailAddress As String
        Dim myCount As Long
        Dim myRecord As Long
        Dim myAttachments As Object
        Dim oAttachment As Object
        Dim strSearch As String
        Dim textMsg As String
        Dim olItems As Outlook.Items
        Dim fFolder As Outlook.MAPIFolder
        Dim ns As Outlook.NameSpace
        Dim myMail As Outlook.MailItem
        Dim myContactItem As Outlook.ContactItem
        Dim datSearchDate As String
        Dim myFlag As String
        Dim LastDateRun As String
        Dim strCategory As String
        Dim SearchOption As String
        Dim oFS As System.IO.StreamWriter
        Dim LDR As String
        ' UserName is only used in the .eml file name built in the SMTP branch; the "" default
        ' applies when the value is absent.
        UserName = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "UserName", "")

        ' Pumps pending window messages so the host form stays responsive before the slow Outlook
        ' automation starts.
        Application.DoEvents()
        Application.DoEvents()
        ' From here on, any failing call is skipped and execution continues, which is why later
        ' code clears Err around SaveAs and Post and uses TypeName checks to see whether a lookup
        ' produced an object.
        On Error Resume Next
        oApp = CreateObject("Outlook.Application")
        ns = oApp.GetNamespace("MAPI")

        ' Logon with no arguments attaches to the default profile's session, which every folder
        ' lookup below uses.
        Call ns.Logon()
        runDate = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", "")
        ' Keeps only the text before the first space, so a stored "date time" value becomes just
        ' the date and the filter starts at midnight of that day; with no space, Mid fails and
        ' runDate keeps its full value.
        runDate = Mid(runDate, 1, InStr(runDate, " ") - 1)
        saveExchangeEmail = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")
        fFolder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        ' The first clause keeps only messages whose BillingInformation is empty; because filing
        ' writes a BillingInformation value, messages filed earlier drop out of every later
        ' search.
        SearchOption = "@SQL=(""urn:schemas:contacts:billinginformation"" IS NULL OR ""urn:schemas:contacts:billinginformation"" = '')"
        ' Later clauses require a receive time on or after midnight of runDate, the message-class
        ' property below, and the read flag set, so unread mail waits for a later run.
        SearchOption = SearchOption & " AND ""urn:schemas:httpmail:datereceived"" >= '" & runDate & " 12:00 AM'"
        SearchOption = SearchOption & " AND ""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Note'"
        SearchOption = SearchOption & " AND ""urn:schemas:httpmail:read"" = 1"
        ' Only the restricted subset is walked, not the whole Inbox.
        olItems = fFolder.Items.Restrict(SearchOption)
        strPath = GetSpecialFolderLocation()
        strPath = strPath & "\FileInboxItems.log"
        ' Passing False overwrites the log, so it only holds the latest run.
        oFS = My.Computer.FileSystem.OpenTextFileWriter(strPath, False)
        oFS.WriteLine("Starting Process FileInboxItems: " & Now() & " - Records: " & olItems.Count)
        ' The profile folder is resolved by entry ID and store ID; the contact and default target
        ' folders are its subfolders.
        oOlkPFolder = ns.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID())
        oOlkCFolder = oOlkPFolder.Folders("Account Contacts")
        oOlkEFolder = oOlkPFolder.Folders("Email")
        ' If there is no "Email" subfolder the lookup leaves Nothing, and "Notes" is used as the
        ' default target instead.
        If TypeName(oOlkEFolder) = "Nothing" Then
            oOlkEFolder = oOlkPFolder.Folders("Notes")
        End If
        ' The count is captured once, so the loop bound stays fixed while items are changed and
        ' saved.
        myCount = olItems.Count
        ' Walks from the highest index down to 1.
        For myRecord = myCount To 1 Step -1
            ' Items that are not plain notes jump straight to the end of the loop; they have no
            ' per-message references to release.
            If olItems(myRecord).MessageClass <> "IPM.Note" Then GoTo nextIteration
            ' Despite its name, ExitThisSub is inside the loop: this only skips the current
            ' message, which stays unfiled and unmarked.
            If olItems(myRecord).Sensitivity <> Outlook.OlSensitivity.olNormal Then GoTo ExitThisSub
            ' The message is wrapped in a SalesOutlookOMG.SafeMailItem, and sender properties are
            ' then read through item.Fields using the SCA_ tags.
            item = CreateObject("SalesOutlookOMG.SafeMailItem")
            item.Item = olItems(myRecord)
            ' SMTP senders are always looked up; other senders are looked up only when the
            ' SaveExchangeEmail setting is "1".
            If UCase(item.Fields(SCA_PR_SENDER_ADDRTYPE)) = "SMTP" Then
                ' Builds three LIKE clauses, each matching the sender address as a substring of
                ' one contact property; embedded single quotes are doubled so an address fragment
                ' like a'b becomes a''b and does not end the string literal.
                strSearch = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Replace(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS), "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS), "'", "''") & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS), "'", "''") & "%'"
                ' Find returns the first matching contact or nothing; with no match the message is
                ' left untouched and is searched again on later runs while it is still inside the
                ' date window.
                contactItem = oOlkCFolder.Items.Find(strSearch)
                ' TypeName confirms a real ContactItem was returned before its properties are
                ' used.
                If TypeName(contactItem) = "ContactItem" Then
                    ' The flag is reset before each read, so if the property is missing and the
                    ' read fails, the flag stays False instead of keeping an earlier value.
                    contactFlag = False
                    contactFlag = contactItem.UserProperties.Item("Do Not Autofile").Value
                    ' Contacts marked Do Not Autofile leave the message unfiled and unmarked.
                    If contactFlag = True Then GoTo ExitThisSub
                    contactFlag = False
                    contactFlag = contactItem.UserProperties.Item("Private Folder").Value
                    ' Clearing the folder first means a failed GetFolderFromID leaves Nothing,
                    ' which triggers the Notes fallback below.
                    oOlkEFolder = Nothing
                    If contactFlag = True Then
                        ' Private contacts file into the folder named by the entry ID and store ID
                        ' stored on the contact.
                        oOlkEFolder = ns.GetFolderFromID(contactItem.UserProperties.Item("PrivateEntryID").Value, contactItem.UserProperties.Item("PrivateStoreID").Value)
                    Else
                        oOlkEFolder = oOlkPFolder.Folders("Email")
                    End If
                    If TypeName(oOlkEFolder) = "Nothing" Then
                        oOlkEFolder = oOlkPFolder.Folders("Notes")
                    End If
                    ' Create a post
                    If oOlkEFolder.Name = ns.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
                        oOlkEFolder = oOlkPFolder.Folders("Notes")
                    End If
                    ' Creates a new post in the chosen folder; each property copy below is
                    ' independent, so one that fails is skipped and the rest are still written.
                    detailItem = oOlkEFolder.Items.Add("IPM.Post.Note")
                    detailItem.UserProperties.Item("AccountID").Value = contactItem.UserProperties.Item("AccountID").Value
                    detailItem.UserProperties.Item("ContactID").Value = contactItem.UserProperties.Item("ContactID").Value
                    detailItem.UserProperties.Item("Account Manager").Value = contactItem.UserProperties.Item("Account Manager").Value
                    detailItem.UserProperties.Item("Team").Value = contactItem.UserProperties.Item("Team").Value
                    detailItem.UserProperties.Item("Alignment").Value = contactItem.UserProperties.Item("Alignment").Value
                    detailItem.UserProperties.Item("Account Name").Value = contactItem.CompanyName
                    detailItem.UserProperties.Item("Contact Name").Value = contactItem.FullName
                    ' The "(STARTUP)" suffix marks posts made by this run, as opposed to other
                    ' filing paths.
                    detailItem.UserProperties.Item("Type").Value = "Email (Received)" & "(STARTUP)"
                    ' NoteID holds the entry ID of the source message, linking the post back to
                    ' it.
                    detailItem.UserProperties.Item("NoteID").Value = item.EntryID
                    detailItem.Subject = item.Subject
                    oFS.WriteLine("Filing SMTP: " & detailItem.Subject & " - Record: " & myRecord)
                    ' The body is the original body with two blank lines in front of it.
                    detailItem.Body = vbNewLine & vbNewLine & item.Body
                    detailItem.UserProperties.Item("Activity Date").Value = item.SentOn
                    detailItem.UserProperties.Item("Original Sender").Value = item.SenderName
                    detailItem.UserProperties.Item("Original Sent Time").Value = item.SentOn
                    ' The OneDrivePath value is read again for every filed message; CreateSubKey
                    ' opens the key, or creates it if missing.
                    Dim OneDriveKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                    Dim OneDrivePath As String = ""
                    OneDrivePath = OneDriveKey.GetValue("OneDrivePath", "")
                    OneDriveKey.Close()
                    Dim accNameProcessed As String = ""
                    Dim numFiles As Double = 0
                    ' The subfolder name comes from the account name, or from the contact name
                    ' when the account name is blank.
                    If OneDrivePath <> "" Then
                        accNameProcessed = Trim(detailItem.UserProperties.Item("Account Name").Value)
                        If accNameProcessed = "" Then accNameProcessed = Trim(detailItem.UserProperties.Item("Contact Name").Value)
                        ' Each listed character becomes a space, and the double-space pass runs
                        ' only once at this point in the order; for example "A/B: Co" becomes "\A
                        ' B Co\", but "A & B" keeps three spaces because "&" is replaced later.
                        accNameProcessed = Replace(accNameProcessed, "'", " ")
                        accNameProcessed = Replace(accNameProcessed, ":", " ")
                        accNameProcessed = Replace(accNameProcessed, "\", " ")
                        accNameProcessed = Replace(accNameProcessed, "/", " ")
                        accNameProcessed = Replace(accNameProcessed, "'", " ")
                        accNameProcessed = Replace(accNameProcessed, ",", " ")
                        accNameProcessed = Replace(accNameProcessed, "  ", " ")
                        accNameProcessed = Replace(accNameProcessed, "?", " ")
                        accNameProcessed = Replace(accNameProcessed, "&", " ")
                        accNameProcessed = Replace(accNameProcessed, "*", " ")
                        accNameProcessed = Replace(accNameProcessed, vbNewLine, " ")
                        accNameProcessed = Replace(accNameProcessed, vbTab, " ")
                        accNameProcessed = Replace(accNameProcessed, "#", " ")
                        accNameProcessed = Replace(accNameProcessed, "!", " ")
                        accNameProcessed = Replace(accNameProcessed, "+", " ")
                        accNameProcessed = Replace(accNameProcessed, "|", " ")
                        accNameProcessed = Replace(accNameProcessed, "=", " ")
                        accNameProcessed = Replace(accNameProcessed, "$", " ")
                        accNameProcessed = Replace(accNameProcessed, "@", " ")
                        accNameProcessed = Replace(accNameProcessed, ">", " ")
                        accNameProcessed = Replace(accNameProcessed, "<", " ")
                        accNameProcessed = Replace(accNameProcessed, "`", " ")
                        accNameProcessed = Replace(accNameProcessed, Chr(34), " ")
                        accNameProcessed = Replace(accNameProcessed, "%", " ")
                        accNameProcessed = Replace(accNameProcessed, "~", " ")
                        accNameProcessed = Trim(accNameProcessed)
                        ' Wrapping in backslashes makes the name a path segment that the file name
                        ' can be appended to directly.
                        accNameProcessed = "\" & accNameProcessed & "\"
                    End If
                    ' The account subfolder is added only when a root path is configured.
                    If OneDrivePath <> "" Then OneDrivePath = OneDrivePath & accNameProcessed
                    ' Creates the account subfolder on first use, so GetFiles below has a folder
                    ' to read.
                    If Not System.IO.Directory.Exists(OneDrivePath) Then
                        System.IO.Directory.CreateDirectory(OneDrivePath)
                    End If
                    numFiles = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count
                    ' When the folder already holds more than 49990 .eml files, the path is
                    ' cleared and the message is attached to the post instead.
                    If numFiles > 49990 Then OneDrivePath = ""
                    If OneDrivePath <> "" Then
                        Dim newSubj As String
                        ' The file name is account name, "Received", contact name, subject,
                        ' UserName and sent time, joined with hyphens.
                        newSubj = Trim(detailItem.UserProperties.Item("Account Name").Value) & "-" &
                                  "Received-" &
                            detailItem.UserProperties.Item("Contact Name").Value & "-" &
                            item.Subject & "-" &
                            UserName & "-" &
                            item.senton
                        ' The same cleanup as above, plus dots and parentheses, so the only dot
                        ' left in the file name is the one before "eml".
                        newSubj = Replace(newSubj, ":", " ")
                        newSubj = Replace(newSubj, "\", " ")
                        newSubj = Replace(newSubj, "/", " ")
                        newSubj = Replace(newSubj, "'", " ")
                        newSubj = Replace(newSubj, ",", " ")
                        newSubj = Replace(newSubj, ".", " ")
                        newSubj = Replace(newSubj, "  ", " ")
                        newSubj = Replace(newSubj, "?", " ")
                        newSubj = Replace(newSubj, "&", " ")
                        newSubj = Replace(newSubj, "*", " ")
                        newSubj = Replace(newSubj, vbNewLine, " ")
                        newSubj = Replace(newSubj, vbTab, " ")
                        newSubj = Replace(newSubj, "#", " ")
                        newSubj = Replace(newSubj, "!", " ")
                        newSubj = Replace(newSubj, "+", " ")
                        newSubj = Replace(newSubj, "|", " ")
                        newSubj = Replace(newSubj, "=", " ")
                        newSubj = Replace(newSubj, "$", " ")
                        newSubj = Replace(newSubj, "@", " ")
                        newSubj = Replace(newSubj, "`", " ")
                        newSubj = Replace(newSubj, Chr(34), " ")
                        newSubj = Replace(newSubj, "~", " ")
                        newSubj = Replace(newSubj, "(", " ")
                        newSubj = Replace(newSubj, ")", " ")
                        newSubj = Replace(newSubj, "%", " ")
                        newSubj = Replace(newSubj, ">", " ")
                        newSubj = Replace(newSubj, "<", " ")
                        ' Cuts the end of the name so the folder path plus name is at most 250
                        ' characters before ".eml" is added; for example, 200 + 80 = 280 gives
                        ' trimLen 30, so the name keeps 50 characters and the full path is 254
                        ' with the extension.
                        If Len(OneDrivePath & newSubj) >= 250 Then
                            Dim trimLen As Int16 = Len(OneDrivePath & newSubj) - 250
                            newSubj = Mid(newSubj, 1, Len(newSubj) - trimLen)
                        End If
                        ' Err is cleared so the check below reflects only SaveAs.
                        Err.Clear()
                        ' Saves the whole message in RFC822 format as an .eml file in the account
                        ' folder.
                        item.SaveAs(OneDrivePath & newSubj & ".eml", Redemption.rdoSaveAsType.olRFC822)
                        ' If the save fails, the message is attached to the post instead, so the
                        ' post always carries the mail one way or the other.
                        If Err.Number <> 0 Then
                            myAttachments = detailItem.Attachments
                            oAttachment = myAttachments.Add(item, , 1)
                        Else
                            ' Only the relative part, "\account\name.eml", is stored; anyone
                            ' reading it must add the configured root path.
                            detailItem.UserProperties.Item("OneDriveAttachment").Value = accNameProcessed & newSubj & ".eml"
                        End If
                    Else
                        myAttachments = detailItem.Attachments
                        oAttachment = myAttachments.Add(item, , 1) 'ENSURES AN EML ATTACH...
                    End If
                    ' Errors are cleared so a leftover error from property copying or attaching is
                    ' not mistaken for a Post failure.
                    Err.Clear()
                    detailItem.Post()
                    ' The colon puts both statements under the If: on failure the error is logged
                    ' and the original is not marked, so it will be picked up again next run.
                    If Err.Number <> 0 Then oFS.WriteLine("Error saving record: " & Err.Description & " - Record: " & myRecord) : GoTo ExitThisSub
                    Application.DoEvents()
                    ' An existing flag is kept; only unflagged messages are set to complete.
                    If item.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                        item.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    End If
                    item.FlagRequest = "SO-Received eMail Auto Filed"
                    ' A non-empty BillingInformation is what removes this message from the
                    ' restriction on every later run.
                    item.BillingInformation = "SO Auto Filed (STARTUP)"
                    Err.Clear()
                    ' Saves the flag and billing changes back to the original message.
                    item.Save()
                    Application.DoEvents()
                End If
                Application.DoEvents()
            ElseIf LCase(saveExchangeEmail) = "1" Then
                'message NOT in one of my folders, must first check sender...
                oSender = item.Sender
                ' The sender's address is read from the sender object by its numeric tag, trimmed.
                strSenderEmailAddress = Trim(oSender.Fields(972947486))
                ' The message's own sender-address field is read as a second candidate.
                strEmail1Address = Trim(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS))
                ' Three buildSearch clauses, one for each contact address field, are joined with
                ' Or.
                strSearch = buildSearch(strSenderEmailAddress, "Email1Address") & " Or " &
                    buildSearch(strSenderEmailAddress, "Email2Address") & " Or " &
                    buildSearch(strSenderEmailAddress, "Email3Address")
                ' When the message carries its own sender address, three more clauses for it are
                ' added, giving six alternatives.
                If strEmail1Address <> "" Then
                    strSearch = strSearch & " Or " &
                             buildSearch(Trim(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email1Address") & " Or " &
                             buildSearch(Trim(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email2Address") & " Or " &
                             buildSearch(Trim(item.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email3Address")
                End If
                ' Contact lookup, Do Not Autofile check and folder choice follow the SMTP branch,
                ' except that there is no check against the Inbox name.
                contactItem = oOlkCFolder.Items.Find(strSearch)
                If TypeName(contactItem) = "ContactItem" Then
                    contactFlag = False
                    contactFlag = contactItem.UserProperties.Item("Do Not Autofile").Value
                    If contactFlag = True Then GoTo ExitThisSub
                    contactFlag = False
                    contactFlag = contactItem.UserProperties.Item("Private Folder").Value
                    oOlkEFolder = Nothing
                    If contactFlag = True Then
                        oOlkEFolder = ns.GetFolderFromID(contactItem.UserProperties.Item("PrivateEntryID").Value, contactItem.UserProperties.Item("PrivateStoreID").Value)
                    Else
                        oOlkEFolder = oOlkPFolder.Folders("Email")
                    End If
                    If TypeName(oOlkEFolder) = "Nothing" Then
                        oOlkEFolder = oOlkPFolder.Folders("Notes")
                    End If
                    ' Create a post
                    detailItem = oOlkEFolder.Items.Add("IPM.Post.Note")
                    detailItem.UserProperties.Item("AccountID").Value = contactItem.UserProperties.Item("AccountID").Value
                    detailItem.UserProperties.Item("ContactID").Value = contactItem.UserProperties.Item("ContactID").Value
                    detailItem.UserProperties.Item("Account Manager").Value = contactItem.UserProperties.Item("Account Manager").Value
                    detailItem.UserProperties.Item("Team").Value = contactItem.UserProperties.Item("Team").Value
                    detailItem.UserProperties.Item("Alignment").Value = contactItem.UserProperties.Item("Alignment").Value
                    detailItem.UserProperties.Item("Account Name").Value = contactItem.CompanyName
                    detailItem.UserProperties.Item("Contact Name").Value = contactItem.FullName
                    detailItem.UserProperties.Item("Type").Value = "Email (Received)" & "(STARTUP)"
                    detailItem.UserProperties.Item("NoteID").Value = item.EntryID
                    detailItem.Subject = item.Subject
                    ' "EX" in the log marks messages filed through this branch.
                    oFS.WriteLine("Filing EX  : " & detailItem.Subject & " - Record: " & myRecord)
                    detailItem.Body = vbNewLine & vbNewLine & item.Body
                    detailItem.UserProperties.Item("Activity Date").Value = item.SentOn
                    detailItem.UserProperties.Item("Original Sender").Value = item.SenderName
                    detailItem.UserProperties.Item("Original Sent Time").Value = item.SentOn
                    ' The registry read, account subfolder cleanup and file-count limit repeat the
                    ' SMTP branch step for step.
                    Dim OneDriveKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                    Dim OneDrivePath As String = ""
                    OneDrivePath = OneDriveKey.GetValue("OneDrivePath", "")
                    OneDriveKey.Close()
                    Dim accNameProcessed As String = ""
                    Dim numFiles As Double = 0
                    If OneDrivePath <> "" Then
                        accNameProcessed = Trim(detailItem.UserProperties.Item("Account Name").Value)
                        If accNameProcessed = "" Then accNameProcessed = Trim(detailItem.UserProperties.Item("Contact Name").Value)
                        accNameProcessed = Replace(accNameProcessed, "'", " ")
                        accNameProcessed = Replace(accNameProcessed, ":", " ")
                        accNameProcessed = Replace(accNameProcessed, "\", " ")
                        accNameProcessed = Replace(accNameProcessed, "/", " ")
                        accNameProcessed = Replace(accNameProcessed, "'", " ")
                        accNameProcessed = Replace(accNameProcessed, ",", " ")
                        accNameProcessed = Replace(accNameProcessed, "  ", " ")
                        accNameProcessed = Replace(accNameProcessed, "?", " ")
                        accNameProcessed = Replace(accNameProcessed, "&", " ")
                        accNameProcessed = Replace(accNameProcessed, "*", " ")
                        accNameProcessed = Replace(accNameProcessed, vbNewLine, " ")
                        accNameProcessed = Replace(accNameProcessed, vbTab, " ")
                        accNameProcessed = Replace(accNameProcessed, "#", " ")
                        accNameProcessed = Replace(accNameProcessed, "!", " ")
                        accNameProcessed = Replace(accNameProcessed, "+", " ")
                        accNameProcessed = Replace(accNameProcessed, "|", " ")
                        accNameProcessed = Replace(accNameProcessed, "=", " ")
                        accNameProcessed = Replace(accNameProcessed, "$", " ")
                        accNameProcessed = Replace(accNameProcessed, "@", " ")
                        accNameProcessed = Replace(accNameProcessed, ">", " ")
                        accNameProcessed = Replace(accNameProcessed, "<", " ")
                        accNameProcessed = Replace(accNameProcessed, "`", " ")
                        accNameProcessed = Replace(accNameProcessed, Chr(34), " ")
                        accNameProcessed = Replace(accNameProcessed, "%", " ")
                        accNameProcessed = Replace(accNameProcessed, "~", " ")
                        accNameProcessed = Trim(accNameProcessed)
                        accNameProcessed = "\" & accNameProcessed & "\"
                    End If
                    If OneDrivePath <> "" Then OneDrivePath = OneDrivePath & accNameProcessed
                    If Not System.IO.Directory.Exists(OneDrivePath) Then
                        System.IO.Directory.CreateDirectory(OneDrivePath)
                    End If
                    numFiles = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count
                    If numFiles > 49990 Then OneDrivePath = ""
                    If OneDrivePath <> "" Then
                        'need to shorten the subject in the EML filename to avoid error messages
                        'due to path too long for longer subject lines (files longer than 250
                        'characters cannot function on SharePoint Online).
                        Dim newSubj As String
                        ' Unlike the SMTP branch, this name has no "Received" part and no
                        ' UserName; the sent time is converted explicitly with CStr.
                        newSubj = Trim(detailItem.UserProperties.Item("Account Name").Value) & "-" &
                            detailItem.UserProperties.Item("Contact Name").Value & "-" &
                            item.Subject & "-" & CStr(item.SentOn)
                        newSubj = Replace(newSubj, ":", " ")
                        newSubj = Replace(newSubj, "\", " ")
                        newSubj = Replace(newSubj, "/", " ")
                        newSubj = Replace(newSubj, "'", " ")
                        newSubj = Replace(newSubj, ",", " ")
                        newSubj = Replace(newSubj, ".", " ")
                        newSubj = Replace(newSubj, "  ", " ")
                        newSubj = Replace(newSubj, "?", " ")
                        newSubj = Replace(newSubj, "&", " ")
                        newSubj = Replace(newSubj, "*", " ")
                        newSubj = Replace(newSubj, vbNewLine, " ")
                        newSubj = Replace(newSubj, vbTab, " ")
                        newSubj = Replace(newSubj, "#", " ")
                        newSubj = Replace(newSubj, "!", " ")
                        newSubj = Replace(newSubj, "+", " ")
                        newSubj = Replace(newSubj, "|", " ")
                        newSubj = Replace(newSubj, "=", " ")
                        newSubj = Replace(newSubj, "$", " ")
                        newSubj = Replace(newSubj, "@", " ")
                        newSubj = Replace(newSubj, "`", " ")
                        newSubj = Replace(newSubj, Chr(34), " ")
                        newSubj = Replace(newSubj, "~", " ")
                        newSubj = Replace(newSubj, "(", " ")
                        newSubj = Replace(newSubj, ")", " ")
                        newSubj = Replace(newSubj, "%", " ")
                        newSubj = Replace(newSubj, ">", " ")
                        newSubj = Replace(newSubj, "<", " ")
                        ' Same 250-character limit as in the SMTP branch.
                        If Len(OneDrivePath & newSubj) >= 250 Then
                            Dim trimLen As Int16 = Len(OneDrivePath & newSubj) - 250
                            newSubj = Mid(newSubj, 1, Len(newSubj) - trimLen)
                        End If
                        Err.Clear()
                        ' On failure the message is attached to the post; on success the relative
                        ' .eml path is stored on the post.
                        item.SaveAs(OneDrivePath & newSubj & ".eml", Redemption.rdoSaveAsType.olRFC822)
                        If Err.Number <> 0 Then
                            myAttachments = detailItem.Attachments
                            oAttachment = myAttachments.Add(item, , 1)
                        Else
                            detailItem.UserProperties.Item("OneDriveAttachment").Value = accNameProcessed & newSubj & ".eml"
                        End If
                    Else
                        myAttachments = detailItem.Attachments
                        oAttachment = myAttachments.Add(item, , 1) 'ENSURES AN EML ATTACH...
                    End If
                    Err.Clear()
                    detailItem.Post()
                    ' A failed Post leaves the original unmarked, so it is retried on the next
                    ' run.
                    If Err.Number <> 0 Then oFS.WriteLine("Error saving record: " & Err.Description & " - Record: " & myRecord) : GoTo ExitThisSub
                    Application.DoEvents()
                    If item.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                        item.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    End If
                    ' These marks match the SMTP branch, so both kinds of message drop out of
                    ' later searches the same way.
                    item.FlagRequest = "SO-Received eMail Auto Filed"
                    item.BillingInformation = "SO Auto Filed (STARTUP)"
                    item.Save()
                    Application.DoEvents()
                    ' The sender object is only set in this branch, so it is released here.
                    oSender = Nothing
                End If
            End If
' Reached by normal fall-through and by every skip inside a message; it releases per-message COM
' references before the next record.
ExitThisSub:
            contactItem = Nothing
            myAttachments = Nothing
            detailItem = Nothing
            item = Nothing
' Non-note items jump here, past the releases, because they have nothing to release.
nextIteration:
            Application.DoEvents()
        Next
        ' The closing line repeats the count of the restricted collection next to the end time.
        oFS.WriteLine("Ending Process FileInboxItems: " & Now() & " - Records: " & olItems.Count)
        ' Closing the writer flushes the log to disk.
        oFS.Close()
        oFS = Nothing
        fFolder = Nothing
        olItems = Nothing
        ' Ends the MAPI session opened by Logon at the start.
        ns.Logoff()
        ns = Nothing
        myAttachments = Nothing
        myInspector = Nothing
        myMailItem = Nothing
        detailItem = Nothing
        contactItem = Nothing
        pstDetailItem = Nothing
        oOlkCFolder = Nothing
        oOlkPFolder = Nothing
        oOlkEFolder = Nothing
        oSender = Nothing
        myExplorer = Nothing
        oAttachment = Nothing
        fFolder = Nothing
        olItems = Nothing
        ns.Logoff()
        ns = Nothing
        Dim oMail As Outlook.MailItem = Nothing
        ' The run time is saved even if some messages were skipped; the next run's filter starts
        ' at midnight of this day, and messages already filed are excluded by their
        ' BillingInformation value.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", Now)
        changeItem = Nothing
        oMail = Nothing
        myItem = Nothing
        item = Nothing
        myMailItem = Nothing
        pstDetailItem = Nothing
        contactItem = Nothing
        detailItem = Nothing
        contactItem = Nothing
        oOlkCFolder = Nothing
        oOlkPFolder = Nothing
        oOlkEFolder = Nothing
        myInspector = Nothing
        oSender = Nothing
        myExplorer = Nothing
        item = Nothing
        oAttachment = Nothing
        fFolder = Nothing
        olItems = Nothing
        ns.Logoff()
        ns = Nothing
        myContactItem = Nothing
        myAttachments = Nothing
        oAttachment = Nothing
        myItem = Nothing
        fFolder = Nothing
        olItems = Nothing
    End Sub

End Module
