' Files read messages from the default Outlook Inbox as posted notes under an "Account Profiles"
' folder tree, matching each message to a contact by its sender address. The routine first
' restricts the Inbox with a filter built from a stored run date. It wraps each hit as an RDO
' object, looks up the sender in Account Contacts (and also in Leads for SMTP senders), and posts
' a note that carries the contact's account fields and the message body. The message itself is
' saved as an .eml file in a per-account folder under a configured root. It is attached to the
' note instead when no root is set, the folder is full or the save fails. Filed messages are
' flagged and stamped in BillingInformation so later runs skip them, and the run date is written
' back to the registry at the end.
Imports Microsoft.Office.Interop
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Extensibility
Imports CDO
Imports System.Windows
Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports System.Net.Mail
Imports System.Runtime.InteropServices.Marshal
Imports MSHTML
Imports System.DirectoryServices.AccountManagement
Imports System.DirectoryServices

Partial Module Module1

	Public Sub FileInboxItems()
		Dim fldContactsRoot As Outlook.MAPIFolder
		Dim fldContacts As Outlook.MAPIFolder
		Dim fldInbox As Outlook.MAPIFolder
		Dim fldDefaultInbox As Outlook.MAPIFolder
		Dim colInboxItems As Outlook.Items
		Dim objItem As Object
		Dim colContacts As Outlook.PostItem
		Dim eMail As Outlook.MailItem
		Dim objContact As Outlook.ContactItem
		Dim objInsp As Outlook.Inspector
		Dim conEmail As Outlook.Explorer
		Dim objForwarded As Object
		Dim strNewNote As Outlook.PostItem
		Dim AttCollection As Object
		Dim Senders As Object
		Dim strSent As String
		Dim strSender As String
		Dim i As Long
		Dim itemCount As Long
		Dim objRecepients As Object
		Dim objRecepient As Object

		Dim contact As Outlook.ContactItem
		Dim privateFolder As String
		Dim bPrivate As Boolean
		Dim strSub As String
		Dim strFileName As String
		Dim result As Outlook.Results
		Dim strFilter As String
		Dim bActiveContact As Boolean
		Dim demo As Boolean
		Dim fs As FileStream
		Dim registryKey As Microsoft.Win32.RegistryKey
		Dim SaveExchangeEMail As String
		Dim beforeFilter As String
		Dim afterFilter As String
		Dim dblFileCount As Double
		Dim strDocumentFolder As String

		' The user ID read here is used only in the SMTP branch, where it becomes part of the
		' saved .eml file name.
		Dim strUserID As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "UserName", ""))
		' From here on, a failing statement simply falls through to the next one. For that reason,
		' the few calls whose failure matters are wrapped in Err.Clear and a check of Err.Number,
		' and their errors are only written to the log.
		On Error Resume Next

		'Log Start
		Dim enginePath As String
		enginePath = GetSpecialFolderLocation()

		' The log is deleted and reopened without append, so it only ever holds the latest run.
		enginePath = enginePath & "\FileInboxItems.log"
		Kill(enginePath)
		Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(enginePath, False)
		'End Log Start

		Dim appOL As Outlook.Application
		Dim MAPINameSpace As Outlook.NameSpace

		' Outlook is reached through late-bound COM automation. Its Session is kept separately
		' because the private-folder lookup in the Exchange branch and the Inbox-name check in the
		' SMTP branch both go through it.
		appOL = CreateObject("Outlook.Application")
		MAPINameSpace = appOL.Session

		Dim rdo As Object
		Err.Clear()
		' The RDO session provides raw MAPI fields and the RFC822 SaveAs used later. If Logon
		' fails, the run still goes on, and later RDO calls fail silently under Resume Next.
		rdo = CreateObject("SalesOutlookOMG.RDOSession")
		rdo.Logon()
		If Err.Number <> 0 Then sw.WriteLine("error in RDO: " & Err.Description)

		'Code to load items in Inbox
		strDocumentFolder = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", ""))
		' The stored run date is the value of Now written at the end of the previous run.
		' Everything before the first space is kept, so a value made of a date, a space and a time
		' is cut down to the date alone.
		strDocumentFolder = Mid(strDocumentFolder, 1, InStr(strDocumentFolder, " ") - 1)
		sw.WriteLine("Date: " & strDocumentFolder)
		sw.WriteLine("rdo: " & TypeName(rdo))

		' SaveExchangeEmail must be exactly "1" for messages whose sender is not an SMTP address
		' to be filed at all.
		SaveExchangeEMail = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", ""))

		fldDefaultInbox = appOL.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)

		' The restriction first keeps only items whose BillingInformation is empty or null. Filed
		' messages get BillingInformation set further down, so they fall out of every later query.
		strFilter = "@SQL=(" & Chr(34) & "urn:schemas:contacts:billinginformation" & Chr(34) & " IS NULL OR " & Chr(34) & "urn:schemas:contacts:billinginformation" & Chr(34) & " = '')"
		' Received time must be on or after midnight of the stored run date, so a message that
		' arrives on the same day as the last run is still considered.
		strFilter = strFilter & " AND " & Chr(34) & "urn:schemas:httpmail:datereceived" & Chr(34) & " >= '" & strDocumentFolder & " 12:00 AM'"
		' The last two clauses keep plain notes whose message-class property is 'IPM.Note' and
		' only messages already marked read.
		strFilter = strFilter & " AND " & Chr(34) & "http://schemas.microsoft.com/mapi/proptag/0x001a001e" & Chr(34) & " = 'IPM.Note'"
		strFilter = strFilter & " AND " & Chr(34) & "urn:schemas:httpmail:read" & Chr(34) & " = 1"
		sw.WriteLine("Inbox: " & TypeName(fldDefaultInbox))
		colInboxItems = fldDefaultInbox.Items.Restrict(strFilter)
		sw.WriteLine("Starting Process FileInboxItems: " & Now & " - Records: " & colInboxItems.Count)

		' GetFolderId and GetStoreID locate the "Account Profiles" root. Contacts come from its
		' "Account Contacts" subfolder, and notes go to "Email", or to "Notes" if there is no
		' "Email" subfolder.
		fldContactsRoot = appOL.Session.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID)
		fldContacts = fldContactsRoot.Folders("Account Contacts")
		fldInbox = fldContactsRoot.Folders("Email")
		If TypeName(fldInbox) = "Nothing" Then
			fldInbox = fldContactsRoot.Folders("Notes")
		End If
		If TypeName(fldInbox) = "Nothing" Then sw.Close() : Exit Sub
		' A target folder without user-defined properties is treated as not set up. The run then
		' stops before touching any mail and leaves the run date unchanged.
		If fldInbox.UserDefinedProperties.Count = 0 Then sw.Close() : Exit Sub
		' fldEmail keeps the default target, because fldInbox is redirected per message for
		' private contacts.
		Dim fldEmail As Outlook.MAPIFolder = fldInbox

		itemCount = colInboxItems.Count

		' The loop walks from the last index down to 1. If filing an item removes it from the
		' restricted collection, the lower indexes still to be visited stay in place.
		For i = itemCount To 1 Step -1
			' The target folder is reset at the start of every message, so a private-folder
			' redirect for one contact does not carry over to the next.
			fldInbox = fldEmail
			' This check is repeated even though the filter already required 'IPM.Note'. Anything
			' else jumps straight to the cleanup at NextEMail.
			If colInboxItems(i).MessageClass <> "IPM.Note" Then
				GoTo NextEMail
			End If
			Err.Clear()
			objForwarded = rdo.GetRDOObjectFromOutlookObject(colInboxItems(i))
			If Err.Number <> 0 Then sw.WriteLine("error in oCurmail: " & Err.Description)
			' The sender's address type picks the lookup path. "SMTP" addresses are matched
			' directly against contact fields, and every other type goes through the Exchange
			' branch below.
			Select Case UCase(objForwarded.Fields(SCA_PR_SENDER_ADDRTYPE))
				Case "SMTP"
					' The address has each single quote doubled so it can sit inside the SQL
					' string literal. It is then matched with a Like substring test against three
					' named contact properties, and the first match wins.
					strFilter = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & Replace(CStr(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & Replace(CStr(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & Replace(CStr(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "'", "''") & "%'"
					objContact = fldContacts.Items.Find(strFilter)
					If TypeName(objContact) = "Nothing" Then
						' Leads is searched only when Account Contacts has no match. It is reached
						' as a sibling of the Account Profiles root through its Parent.
						objContact = fldContactsRoot.Parent.Folders("Leads").Items.Find(strFilter)
					End If

					If TypeName(objContact) = "ContactItem" Then
						sw.WriteLine("Contact Found: " & objContact.FullName & " - Record: " & i)
						bPrivate = False
						' bPrivate is reset before each read. If the property read fails under
						' Resume Next, the variable keeps False instead of the previous message's
						' value.
						bPrivate = objContact.UserProperties("Do Not Autofile").Value
						If bPrivate = True Then
							sw.WriteLine("Skipping Do Not Autofile : ")
							GoTo NextEMail
						End If
						bPrivate = False
						' Private contacts carry their own entry and store IDs. If that folder
						' cannot be opened, the note falls back to the Notes folder.
						bPrivate = objContact.UserProperties("Private Folder").Value
						If bPrivate = True Then
							fldInbox = Nothing
							fldInbox = appOL.Session.GetFolderFromID(CStr(objContact.UserProperties("PrivateEntryID").Value), objContact.UserProperties("PrivateStoreID").Value)
							If TypeName(fldInbox) = "Nothing" Then
								fldInbox = fldContactsRoot.Folders("Notes")
							End If
						End If

						' If the chosen folder has the same name as the default Inbox, the note
						' goes to Notes instead, so no post is added to a folder named like the
						' Inbox.
						If fldInbox.Name = MAPINameSpace.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
							fldInbox = fldContactsRoot.Folders("Notes")
						End If

						' The new post copies the contact's account, manager, team and alignment
						' fields, so the note can be grouped by account without looking the
						' contact up again.
						strNewNote = fldInbox.Items.Add("IPM.Post.Note")
						strNewNote.UserProperties("AccountID").Value = objContact.UserProperties("AccountID").Value
						strNewNote.UserProperties("ContactID").Value = objContact.UserProperties("ContactID").Value
						strNewNote.UserProperties("Account Manager").Value = objContact.UserProperties("Account Manager").Value
						strNewNote.UserProperties("Team").Value = objContact.UserProperties("Team").Value
						strNewNote.UserProperties("Alignment").Value = objContact.UserProperties("Alignment").Value
						strNewNote.UserProperties("Account Name").Value = objContact.CompanyName
						strNewNote.UserProperties("Contact Name").Value = objContact.FullName
						strNewNote.UserProperties("Type").Value = "Email (Received)(STARTUP)"
						' NoteID stores the original message's EntryID, which links the note back
						' to the mail it was made from.
						strNewNote.UserProperties("NoteID").Value = objForwarded.EntryID
						strNewNote.Subject = objForwarded.Subject
						strNewNote.HTMLBody = objForwarded.htmlBody

						strNewNote.UserProperties("Activity Date").Value = objForwarded.SentOn

						strNewNote.UserProperties("Original Sender").Value = objForwarded.SenderName
						strNewNote.UserProperties("Original Sent Time").Value = objForwarded.SentOn

						Dim rkDocPath As Microsoft.Win32.RegistryKey

						' The OneDrivePath setting is reread for every message. When it is empty,
						' the message is always attached to the note and no file is written.
						rkDocPath = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
						Dim DocumentPath As String = ""
						DocumentPath = CStr(rkDocPath.GetValue("OneDrivePath", ""))
						rkDocPath.Close()
						If DocumentPath <> "" Then

							' The folder name is the account name, or the contact name when there
							' is no account. Characters that are not allowed or are awkward in
							' Windows paths, such as colon, slashes, quotes, question mark,
							' asterisk, angle brackets, pipe and period, are turned into spaces.
							strDocumentFolder = Trim(strNewNote.UserProperties("Account Name").Value)
							If strDocumentFolder = "" Then strDocumentFolder = Trim(strNewNote.UserProperties("Contact Name").Value)
							strDocumentFolder = (Replace(strDocumentFolder, Chr(39), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(58), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(92), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(47), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(39), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(44), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(32) & Chr(32), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(63), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(38), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(42), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(13) & Chr(10), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(9), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(35), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(33), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(43), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(124), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(61), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(36), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(64), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(62), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(60), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(96), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(34), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(37), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(126), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(46), " "))
							strDocumentFolder = Trim(strDocumentFolder)
							' The name is wrapped in backslashes, so appending it to the root
							' gives root\Name\, ready for a file name to follow.
							strDocumentFolder = Chr(92) & strDocumentFolder & Chr(92)
						End If
						If DocumentPath <> "" Then DocumentPath = DocumentPath & strDocumentFolder
						If Not System.IO.Directory.Exists(DocumentPath) Then
							System.IO.Directory.CreateDirectory(DocumentPath)
						End If
						' The .eml files already in the account folder are counted on every
						' message.
						dblFileCount = System.IO.Directory.GetFiles(DocumentPath, "*.eml").Count

						' A folder holding more than 49990 .eml files is treated as full. With
						' 49991 files, for example, DocumentPath is cleared and the message is
						' attached to the note instead.
						If dblFileCount > 49990 Then
							DocumentPath = ""
						End If

						If DocumentPath <> "" Then
							' The file name joins account, "-Received-", contact, subject, user ID
							' and sent time. It is then stripped of the same unsafe characters as
							' the folder name, plus parentheses, and periods are removed so ".eml"
							' is the only extension.
							strFileName = Trim(strNewNote.UserProperties("Account Name").Value) & "-Received-" & strNewNote.UserProperties("Contact Name").Value & "-" & objForwarded.Subject & "-" & strUserID & "-" & objForwarded.senton
							strFileName = (Replace(strFileName, Chr(58), " "))
							strFileName = (Replace(strFileName, Chr(92), " "))
							strFileName = (Replace(strFileName, Chr(47), " "))
							strFileName = (Replace(strFileName, Chr(39), " "))
							strFileName = (Replace(strFileName, Chr(44), " "))
							strFileName = (Replace(strFileName, Chr(46), " "))
							strFileName = (Replace(strFileName, Chr(32) & Chr(32), " "))
							strFileName = (Replace(strFileName, Chr(63), " "))
							strFileName = (Replace(strFileName, Chr(38), " "))
							strFileName = (Replace(strFileName, Chr(42), " "))
							strFileName = (Replace(strFileName, Chr(13) & Chr(10), " "))
							strFileName = (Replace(strFileName, Chr(9), " "))
							strFileName = (Replace(strFileName, Chr(35), " "))
							strFileName = (Replace(strFileName, Chr(33), " "))
							strFileName = (Replace(strFileName, Chr(43), " "))
							strFileName = (Replace(strFileName, Chr(124), " "))
							strFileName = (Replace(strFileName, Chr(61), " "))
							strFileName = (Replace(strFileName, Chr(36), " "))
							strFileName = (Replace(strFileName, Chr(64), " "))
							strFileName = (Replace(strFileName, Chr(96), " "))
							strFileName = (Replace(strFileName, Chr(34), " "))
							strFileName = (Replace(strFileName, Chr(126), " "))
							strFileName = (Replace(strFileName, Chr(40), " "))
							strFileName = (Replace(strFileName, Chr(41), " "))
							strFileName = (Replace(strFileName, Chr(37), " "))
							strFileName = (Replace(strFileName, Chr(62), " "))
							strFileName = (Replace(strFileName, Chr(60), " "))

							' Only the file name is shortened, never the folder. With 270
							' characters in path plus name, delta is 20, the name loses its last
							' 20 characters and the total becomes 250, or 254 once ".eml" is
							' appended.
							If Len(DocumentPath & strFileName) >= 250 Then
								Dim delta As Int16
								delta = (Len(DocumentPath & strFileName) - 250)
								strFileName = Mid(strFileName, 1, Len(strFileName) - delta)

							End If

							Err.Clear()
							' The raw RDO message is saved in RFC822 form. If this fails, the
							' Outlook item is attached to the note so the content is not lost.
							objForwarded.SaveAs(DocumentPath & strFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
							If Err.Number <> 0 Then
								sw.WriteLine("Error saving file: " & Err.Description & " - Record: " & i)
								AttCollection = strNewNote.Attachments
								AttCollection.Add(colInboxItems(i), , Outlook.OlAttachmentType.olByValue)
							Else
								' The note records the path relative to the OneDrivePath root:
								' backslash, folder, backslash, file name and ".eml".
								strNewNote.UserProperties("OneDriveAttachment").Value = strDocumentFolder & strFileName & ".eml"
							End If
						Else
							AttCollection = strNewNote.Attachments
							AttCollection.Add(colInboxItems(i), , Outlook.OlAttachmentType.olByValue)
						End If
						sw.WriteLine("Saving Email: " & objContact.FullName & " " & strNewNote.Subject & " - Record: " & i)
						Err.Clear()
						' If posting fails, the jump to NextEMail skips marking the original
						' message, so it keeps an empty BillingInformation.
						strNewNote.Post()
						If Err.Number <> 0 Then sw.WriteLine("Error saving record: " & Err.Description & " - Record: " & i) : GoTo NextEMail
						' Only unflagged messages are set to complete, so a flag the user already
						' placed is kept. The flag text and BillingInformation mark the message as
						' filed.
						If objForwarded.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
							objForwarded.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
						End If
						objForwarded.FlagRequest = "SO-Received eMail Auto Filed"
						objForwarded.BillingInformation = "SO Auto Filed (STARTUP)"
						Err.Clear()
						objForwarded.Save()
						If Err.Number <> 0 Then sw.WriteLine("Error saving record: " & Err.Description & " - Record: " & i)


					Else
						sw.WriteLine("Contact NOT Found: " & objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS) & " - Record: " & i)
					End If

				Case Else
					' Non-SMTP senders are only filed when the SaveExchangeEmail setting is "1".
					If SaveExchangeEMail <> "1" Then GoTo NextEMail
					Dim s As String
					Senders = objForwarded.Sender
					strSent = Trim(Senders.Fields(&H39FE001E))
					strSender = Trim(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS))
					' The search is built with buildSearch over Email1Address, Email2Address and
					' Email3Address. It uses a field read from the Sender object, and adds the raw
					' sender address as well when that address is not blank.
					strFilter = buildSearch(strSent, "Email1Address") & " Or " & buildSearch(strSent, "Email2Address") & " Or " & buildSearch(strSent, "Email3Address")
					If strSender <> "" Then
						strFilter = strFilter & " Or " & buildSearch(Trim(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email1Address") & " Or " & buildSearch(Trim(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email2Address") & " Or " & buildSearch(Trim(objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email3Address")
					End If
					' Unlike the SMTP branch, only Account Contacts is searched here, with no
					' Leads fallback.
					objContact = fldContacts.Items.Find(strFilter)
					If TypeName(objContact) = "ContactItem" Then
						sw.WriteLine("Contact Found: " & objContact.FullName & " - Record: " & i)
						bPrivate = False
						bPrivate = objContact.UserProperties("Do Not Autofile").Value
						If bPrivate = True Then
							GoTo NextEMail
						End If
						bPrivate = False
						bPrivate = objContact.UserProperties("Private Folder").Value
						' This branch has no check that redirects notes away from a folder named
						' like the Inbox, so a private folder ID is used exactly as stored.
						If bPrivate = True Then
							fldInbox = Nothing
							fldInbox = MAPINameSpace.GetFolderFromID(CStr(objContact.UserProperties("PrivateEntryID").Value), objContact.UserProperties("PrivateStoreID").Value)
							If TypeName(fldInbox) = "Nothing" Then
								fldInbox = fldContactsRoot.Folders("Notes")
							End If
						End If

						' The note is built the same way as in the SMTP branch, with the same
						' "(STARTUP)" type.
						strNewNote = fldInbox.Items.Add("IPM.Post.Note")
						strNewNote.UserProperties("AccountID").Value = objContact.UserProperties("AccountID").Value
						strNewNote.UserProperties("ContactID").Value = objContact.UserProperties("ContactID").Value
						strNewNote.UserProperties("Account Manager").Value = objContact.UserProperties("Account Manager").Value
						strNewNote.UserProperties("Team").Value = objContact.UserProperties("Team").Value
						strNewNote.UserProperties("Alignment").Value = objContact.UserProperties("Alignment").Value
						strNewNote.UserProperties("Account Name").Value = objContact.CompanyName
						strNewNote.UserProperties("Contact Name").Value = objContact.FullName
						strNewNote.UserProperties("Type").Value = "Email (Received)(STARTUP)"
						strNewNote.UserProperties("NoteID").Value = objForwarded.EntryID
						strNewNote.Subject = objForwarded.Subject
						strNewNote.HTMLBody = objForwarded.htmlBody

						strNewNote.UserProperties("Activity Date").Value = objForwarded.SentOn
						strNewNote.UserProperties("Original Sender").Value = objForwarded.SenderName
						strNewNote.UserProperties("Original Sent Time").Value = objForwarded.SentOn
						Dim rkDocPath As Microsoft.Win32.RegistryKey

						rkDocPath = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
						Dim DocumentPath As String = ""

						DocumentPath = CStr(rkDocPath.GetValue("OneDrivePath", ""))
						rkDocPath.Close()
						If DocumentPath <> "" Then
							strDocumentFolder = Trim(strNewNote.UserProperties("Account Name").Value)
							If strDocumentFolder = "" Then strDocumentFolder = Trim(strNewNote.UserProperties("Contact Name").Value)
							strDocumentFolder = (Replace(strDocumentFolder, Chr(39), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(58), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(92), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(47), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(39), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(44), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(32) & Chr(32), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(63), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(38), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(42), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(13) & Chr(10), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(9), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(35), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(33), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(43), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(124), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(61), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(36), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(64), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(62), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(60), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(96), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(34), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(37), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(126), " "))
							strDocumentFolder = (Replace(strDocumentFolder, Chr(46), " "))
							strDocumentFolder = Trim(strDocumentFolder)
							strDocumentFolder = Chr(92) & strDocumentFolder & Chr(92)
						End If
						If DocumentPath <> "" Then DocumentPath = DocumentPath & strDocumentFolder
						If Not System.IO.Directory.Exists(DocumentPath) Then
							System.IO.Directory.CreateDirectory(DocumentPath)
						End If
						dblFileCount = System.IO.Directory.GetFiles(DocumentPath, "*.eml").Count

						If dblFileCount > 49990 Then
							DocumentPath = ""
						End If

						If DocumentPath <> "" Then
							' This file name leaves out the "-Received-" marker and the user ID
							' that the SMTP branch adds. The sent time goes in through CStr.
							strFileName = Trim(strNewNote.UserProperties("Account Name").Value) & "-" & strNewNote.UserProperties("Contact Name").Value & "-" & objForwarded.Subject & "-" & CStr(objForwarded.SentOn)
							strFileName = (Replace(strFileName, Chr(58), " "))
							strFileName = (Replace(strFileName, Chr(92), " "))
							strFileName = (Replace(strFileName, Chr(47), " "))
							strFileName = (Replace(strFileName, Chr(39), " "))
							strFileName = (Replace(strFileName, Chr(44), " "))
							strFileName = (Replace(strFileName, Chr(46), " "))
							strFileName = (Replace(strFileName, Chr(32) & Chr(32), " "))
							strFileName = (Replace(strFileName, Chr(63), " "))
							strFileName = (Replace(strFileName, Chr(38), " "))
							strFileName = (Replace(strFileName, Chr(42), " "))
							strFileName = (Replace(strFileName, Chr(13) & Chr(10), " "))
							strFileName = (Replace(strFileName, Chr(9), " "))
							strFileName = (Replace(strFileName, Chr(35), " "))
							strFileName = (Replace(strFileName, Chr(33), " "))
							strFileName = (Replace(strFileName, Chr(43), " "))
							strFileName = (Replace(strFileName, Chr(124), " "))
							strFileName = (Replace(strFileName, Chr(61), " "))
							strFileName = (Replace(strFileName, Chr(36), " "))
							strFileName = (Replace(strFileName, Chr(64), " "))
							strFileName = (Replace(strFileName, Chr(96), " "))
							strFileName = (Replace(strFileName, Chr(34), " "))
							strFileName = (Replace(strFileName, Chr(126), " "))
							strFileName = (Replace(strFileName, Chr(40), " "))
							strFileName = (Replace(strFileName, Chr(41), " "))
							strFileName = (Replace(strFileName, Chr(37), " "))
							strFileName = (Replace(strFileName, Chr(62), " "))
							strFileName = (Replace(strFileName, Chr(60), " "))

							' The cut is the same as in the SMTP branch: anything over 250
							' characters of path plus name is taken off the end of the name.
							If Len(DocumentPath & strFileName) >= 250 Then
								Dim delta As Int16
								delta = (Len(DocumentPath & strFileName) - 250)
								strFileName = Mid(strFileName, 1, Len(strFileName) - delta)

							End If

							Err.Clear()
							objForwarded.SaveAs(DocumentPath & strFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
							If Err.Number <> 0 Then
								sw.WriteLine("Error saving file: " & Err.Description & " - Record: " & i)
								AttCollection = strNewNote.Attachments
								AttCollection.Add(colInboxItems(i), , Outlook.OlAttachmentType.olByValue)
							Else
								strNewNote.UserProperties("OneDriveAttachment").Value = strDocumentFolder & strFileName & ".eml"
							End If
						Else
							AttCollection = strNewNote.Attachments
							AttCollection.Add(colInboxItems(i), , Outlook.OlAttachmentType.olByValue)
						End If
						Err.Clear()
						sw.WriteLine("Saving Email: " & objContact.FullName & " " & strNewNote.Subject & " - Record: " & i)
						' Err is cleared before the log write rather than right before Post, so an
						' error from the write would also be read as a failed post.
						strNewNote.Post()
						If Err.Number <> 0 Then sw.WriteLine("Error saving record: " & Err.Description & " - Record: " & i) : GoTo NextEMail

						' Marking is the same as in the SMTP branch: flag set to complete only if
						' unflagged, and BillingInformation stamped so the restriction excludes
						' the message next time.
						If objForwarded.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
							objForwarded.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
						End If
						objForwarded.FlagRequest = "SO-Received eMail Auto Filed"
						objForwarded.BillingInformation = "SO Auto Filed (STARTUP)"
						Err.Clear()
						objForwarded.Save()
						If Err.Number <> 0 Then sw.WriteLine("Email Record Not Updated: " & Err.Description & " - Record: " & i)
						Senders = Nothing
					Else
						sw.WriteLine("Contact NOT Found: " & objForwarded.Fields(SCA_PR_SENDER_EMAIL_ADDRESS) & " - Record: " & i)
					End If
			End Select
' Every path for a message ends here. The per-message COM references are released before the next
' index is processed.
NextEMail:
			objContact = Nothing
			AttCollection = Nothing
			strNewNote = Nothing
			objForwarded = Nothing
		Next i
		'Log end
		sw.WriteLine("Ending Process FileInboxItems: " & Now & " - Records: " & colInboxItems.Count)
		' The log is closed after the summary line, which repeats the count of the restricted
		' collection.
		sw.Close()


		fldDefaultInbox = Nothing
		colInboxItems = Nothing
		AttCollection = Nothing
		fldInbox = Nothing
		strNewNote = Nothing
		objContact = Nothing
		colContacts = Nothing
		fldContacts = Nothing
		fldContactsRoot = Nothing

		' The run date is set to Now only when the loop finishes. Early exits above leave it
		' unchanged, so the next run starts again from the old date.
		Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", Now)

		' The remaining COM references are released by setting them to Nothing. Some are released
		' twice, which has no further effect.
		objRecepient = Nothing
		eMail = Nothing
		objItem = Nothing
		objForwarded = Nothing
		strNewNote = Nothing
		objContact = Nothing
		colContacts = Nothing
		fldContacts = Nothing
		fldContactsRoot = Nothing
		objInsp = Nothing
		Senders = Nothing
		conEmail = Nothing
		objRecepients = Nothing
		fldDefaultInbox = Nothing
		colInboxItems = Nothing
		rdo = Nothing
		contact = Nothing
		AttCollection = Nothing
		fldInbox = Nothing
		sw.Close()
		Exit Sub

	End Sub

End Module
