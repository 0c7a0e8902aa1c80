' Files recently sent messages against the contacts in an "Account Profiles" folder tree. Each
' sent message whose recipient matches a contact becomes a post item that carries that contact's
' account fields. For Exchange-type addresses, the message is matched by its sender instead. The
' message is either saved as an .eml file under a configured export folder or attached to the
' post. FileSentItems runs the whole pass: it restricts Sent Items to unmarked notes dated since
' the stored run date, reads each one through an RDO session wrapper, and marks each filed message
' so that later runs' filters skip it. Progress and errors go to a log that is recreated on each
' run, and the run date in the registry is advanced only when the loop completes.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Word
Imports PriteTra.Utility
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices

Partial Module Module1

    ''' <summary>
    ''' Needs an Outlook profile with an "Account Profiles" folder holding "Account Contacts" and
    ''' either "Email" or "Notes"; if these are missing it returns early. Settings are read from the
    ''' add-in's key under HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options, and
    ''' FileSentRunDate is the only value it writes back there.
    ''' </summary>
    Sub FileSentItems()

        Dim bAutoFile As Boolean
        ' Set after the first Exchange-type recipient of a message is handled, so the sender-based
        ' filing in that branch happens at most once per message, even when several recipients are
        ' Exchange addresses.
        Dim bEX As Boolean
        Dim oApp As Outlook.Application
        Dim strFilter As String
        Dim strEmail As String
        Dim strFileName As String
        Dim oProf As Outlook.MAPIFolder
        Dim oContacts As Outlook.MAPIFolder
        Dim oEmail As Outlook.MAPIFolder
        Dim oJournal As Outlook.MAPIFolder
        Dim olCont As ContactItem
        Dim olMail As MailItem
        Dim olPost As Outlook.PostItem
        Dim olNote As Outlook.PostItem
        Dim vAttach As Object
        Dim olInspector As Outlook.Inspector
        Dim olExplorer As Outlook.Explorer
        Dim olAddress As Object
        Dim olAux As Object
        Dim olRec As Object
        Dim strLastName As String
        Dim strName As String
        Dim lngCount As Long
        Dim lngFor As Long
        Dim lngRec As Long
        Dim strSaveExchangeEmail As String
        Dim vTemp As Object
        Dim lngNum As Long
        Dim oNamespace As Outlook.NameSpace
        Dim oItems As Outlook.Items
        Dim oFiltered As Outlook.Items
        Dim oFolder As Outlook.MAPIFolder
        Dim oMail As Outlook.MailItem
        Dim oLeadContact As Outlook.ContactItem
        Dim oSession As Object
        Dim sRunDate As String
        Dim sSearch As String
        Dim sOD As String
        ' Holds the cleaned subfolder, wrapped in backslashes, that is appended to OneDrivePath
        ' and stored on the post. It is only reassigned when OneDrivePath is set, and it is only
        ' read on paths that need OneDrivePath to be set.
        Dim strOneDriveLocation As String = ""
        ' Count of .eml files already in the target folder. Because it is declared at method
        ' level, a failed count call leaves the value from the previous contact in place for the
        ' 49990 check.
        Dim dcount As Double = 0

        ' Any statement that raises an error is skipped and execution moves on. Err.Number is
        ' tested after Err.Clear only where failure must change the path or be logged: RDO logon,
        ' the RDO wrapper, SaveAs, Post and one Save. Elsewhere a failed assignment simply leaves
        ' the variable at its previous value or Nothing.
        On Error Resume Next


        ' The log sits in the folder returned by GetSpecialFolderLocation. Kill removes the
        ' previous run's log, and when there is none the error is ignored.
        strFileName = GetSpecialFolderLocation()

        strFileName = strFileName + "\FileSentItems.log"
        Kill(strFileName)

        Dim oWriter As System.IO.StreamWriter
        ' Append is False, so the file is started fresh. The writer stays open for the whole run
        ' and is closed on both early exits and at the normal end.
        oWriter = My.Computer.FileSystem.OpenTextFileWriter(strFileName, False)

        Err.Clear()
        Dim Rdo
        ' Rdo is late-bound, so calls such as GetRDOObjectFromOutlookObject and SaveAs resolve at
        ' run time. A failed CreateObject or Logon is only logged, and the TypeName line below
        ' shows whether a session object exists.
        Rdo = CreateObject("SalesOutlookOMG.RDOSession")
        Rdo.Logon()
        If Err.Number <> 0 Then

            oWriter.WriteLine("Error in RDO: " & Err.Description)

        End If
        oWriter.WriteLine("Starting Process FileSentItems: " & CStr(Now))
        oWriter.WriteLine("rdo: " & TypeName(Rdo))
        ' Outlook is reached through COM; its Session supplies the default folders and
        ' GetFolderFromID used throughout.
        oApp = CreateObject("Outlook.Application")
        ' FileSentRunDate holds the text of Now written at the end of the last completed run.
        ' Keeping only the text before the first space leaves the date part, which the filter
        ' pairs with midnight. With no space, InStr returns 0 and Mid receives a length of -1,
        ' which raises an error, so that assignment is skipped and sRunDate keeps the whole value.
        sRunDate = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileSentRunDate", "")
        sRunDate = Mid(sRunDate, 1, InStr(sRunDate, " ") - 1)
        ' Only the value "1" lets Exchange-type recipients be filed. The SMTP branch reads the
        ' same registry value again, per recipient, into sOD.
        strSaveExchangeEmail = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")


        ' Only the default Sent Items folder of the current session is scanned.
        oFolder = oApp.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail)

        oWriter.WriteLine("SentItems: " & TypeName(oFolder))


        ' The DASL filter has three parts. It selects messages whose billing information is null
        ' or empty, dated on or after midnight of the stored run date, whose property in the last
        ' clause equals 'IPM.Note'. Filing sets a non-empty BillingInformation below, and that is
        ' what keeps a later run from filing the same message again. Chr(34) supplies the double
        ' quotes DASL needs around each property name.
        strFilter = "@SQL=(" & Chr(34) & "urn:schemas:contacts:billinginformation" & Chr(34)
        strFilter = strFilter & " IS NULL OR " & Chr(34) & "urn:schemas:contacts:billinginformation" & Chr(34) + " = '')"
        strFilter = strFilter & " AND " & Chr(34) & "urn:schemas:httpmail:datereceived" & Chr(34) + " >= '" & sRunDate & " 12:00:00 AM'"
        strFilter = strFilter & " AND " & Chr(34) & "http://schemas.microsoft.com/mapi/proptag/0x001a001e" & Chr(34) + " = 'IPM.Note'"

        ' Restrict returns a separate Items collection over the matches; its Count is logged here
        ' and sets the loop bounds.
        oFiltered = oFolder.Items.Restrict(strFilter)
        ' A log that ends right after this line, with no ending line, means the run stopped at one
        ' of the folder checks below.
        oWriter.WriteLine("Date: " & sRunDate & " - Items to Search: " & CStr(oFiltered.Count))

        ' GetFolderId and GetStoreID supply the entry and store IDs of "Account Profiles". Its
        ' subfolders provide the contacts to search and the default destination for posts.
        oProf = oApp.Session.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID())
        oContacts = oProf.Folders("Account Contacts")
        oEmail = oProf.Folders("Email")
        ' A failed Folders lookup leaves oEmail as Nothing under Resume Next, which TypeName
        ' reports as "Nothing". In that case "Notes" is tried instead of "Email".
        If TypeName(oEmail) = "Nothing" Then oEmail = oProf.Folders("Notes")
        If TypeName(oEmail) = "Nothing" Then oWriter.Close() : Exit Sub
        ' Posts below set many UserProperties by name, so a destination with no user-defined
        ' fields ends the run. Both early exits close the log but skip the FileSentRunDate update,
        ' so the next run scans from the same date.
        If oEmail.UserDefinedProperties.Count = 0 Then oWriter.Close() : Exit Sub
        ' Keeps the profile's destination folder so that each recipient starts from it again after
        ' a "Private Folder" contact or the Inbox check has switched oEmail.
        Dim oDefaultEmail As Outlook.MAPIFolder = oEmail

        lngCount = oFiltered.Count
        lngRec = 1
        ' Indexes run from the last match down to 1. lngNum is also logged as the record number,
        ' so the record numbers in the log count down through the run.
        For lngNum = lngCount To 1 Step -1


            ' The Then part is empty and the work is in Else: only items whose MessageClass is
            ' exactly "IPM.Note" are processed. Any other item goes straight to the per-message
            ' cleanup at NextMail.
            If oFiltered.Item(lngNum).MessageClass <> "IPM.Note" Then
            Else

                ' Personal, private or confidential messages skip all recipients and are never
                ' marked. They therefore match the filter again on any later run whose date still
                ' covers them.
                If oFiltered.Item(lngNum).Sensitivity <> OlSensitivity.olNormal Then GoTo NextMail
                Err.Clear()
                ' oMail is the Outlook item itself and is used only when the message is attached
                ' to a post. olAux is the RDO wrapper of the same item; it supplies recipients,
                ' fields and sender, and handles SaveAs and the final marking.
                oMail = oFiltered.Item(lngNum)
                olAux = Rdo.GetRDOObjectFromOutlookObject(oFiltered.Item(lngNum))
                ' A failed wrapper is only logged; processing of this message continues.
                If Err.Number <> 0 Then

                    oWriter.WriteLine("Error in oCurmail: " & Err.Description)

                End If
                ' Cleared for every message, so each message allows one Exchange-based filing.
                bEX = False
                ' Each recipient is matched on its own, so a message sent to several matching
                ' contacts produces one post per contact. The message is re-marked and saved again
                ' after each post.
                For lngFor = 1 To olAux.Recipients.Count
                    sSearch = ""
                    ' Undoes any private-folder or Notes redirection made for the previous
                    ' recipient before this one is matched.
                    oEmail = oDefaultEmail
                    strName = olAux.Recipients(lngFor).Name
                    olAddress = olAux.Recipients.Item(lngFor).AddressEntry
                    ' The address entry's field at &H3002001E is read and uppercased. "SMTP" takes
                    ' the search by recipient address; any other value goes to the Exchange path
                    ' under Case Else.
                    Select Case UCase(olAddress.Fields(&H3002001E))
                        Case "SMTP"
                            ' In this branch the recipient's Address is both the search text and
                            ' the value checked against the user's domain.
                            strEmail = olAux.Recipients(lngFor).Address

                            ' A blank address is logged and the recipient is skipped before any
                            ' search runs.
                            If strEmail = "" Then
                                oWriter.WriteLine("Current email: iS BLANK")
                                GoTo NextLine
                            End If
                            Select Case UCase(olAddress.Fields(&H3002001E))
                                Case "SMTP"
                                    ' The query matches the address as a substring of any of three
                                    ' named contact properties (Like '%...%'), so a contact whose
                                    ' stored value merely contains the address also matches.
                                    ' Single quotes are doubled to keep them inside the quoted
                                    ' literal: ab'c becomes ab''c.
                                    sSearch = "@SQL=" + Chr(34) + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" _
                                   + Chr(34) + " Like '%" + Replace(strEmail, "'", "''") + "%' OR " _
                                   + Chr(34) + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" _
                                   + Chr(34) + " Like '%" + Replace(strEmail, "'", "''") + "%' OR " _
                                   + Chr(34) + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" _
                                   + Chr(34) + " Like '%" + Replace(strEmail, "'", "''") + "%'"
                                    Dim oCurUserDomain As Object
                                    Dim sDomain As String
                                    sDomain = ""
                                    ' The domain is the text after the first "@" of the current
                                    ' user's SMTP address, trimmed and capped at 100 characters.
                                    ' With no "@", InStr returns 0 and the whole address is kept.
                                    ' If CreateObject fails, reading SmtpAddress fails too,
                                    ' sDomain stays empty, and the internal-address check below is
                                    ' disabled.
                                    oCurUserDomain = CreateObject("SalesOutlookOMG.SafeCurrentUser")
                                    sDomain = oCurUserDomain.SmtpAddress
                                    sDomain = Trim(Mid(sDomain, InStr(1, sDomain, "@") + 1, 100))
                                    oCurUserDomain = Nothing
                                    sOD = ""
                                    ' Re-read from the registry for every SMTP recipient; only the
                                    ' exact value "0" turns on the internal-address skip.
                                    sOD = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")
                                    If sOD = "0" Then
                                        ' With SaveExchangeEmail set to "0", a recipient is
                                        ' treated as internal and skipped when the domain of its
                                        ' address equals the user's domain.
                                        If sDomain <> "" AndAlso StrComp(Trim(Mid(strEmail, InStr(1, strEmail, "@") + 1)), sDomain, CompareMethod.Text) = 0 Then '5/25/2015
                                            oWriter.WriteLine("Internal email skip out: " & olAux.Recipients(lngFor).Address)
                                            GoTo NextLine
                                        End If
                                    End If
                                    ' Find returns the first matching item or Nothing. The "Leads"
                                    ' folder, located under the parent of "Account Profiles", is
                                    ' searched only when "Account Contacts" has no match.
                                    olCont = oContacts.Items.Find(sSearch)

                                    If TypeName(olCont) = "Nothing" Then
                                        olCont = oProf.Parent.Folders("Leads").Items.Find(sSearch)
                                    End If
                                    ' The match must be a ContactItem. Any other item type found
                                    ' by either search, or Nothing, is logged as not found, and
                                    ' the message stays unmarked for this recipient.
                                    If TypeName(olCont) = "ContactItem" Then
                                        oWriter.WriteLine("Contact Found: " & olCont.FullName & " - Record: " & CStr(lngNum))

                                        bAutoFile = False
                                        ' Preset to False so that a contact lacking this property,
                                        ' whose read fails under Resume Next, is treated as not
                                        ' opted out. An opted-out contact skips the recipient
                                        ' without any post or marking.
                                        bAutoFile = olCont.UserProperties("Do Not Autofile").Value
                                        If bAutoFile = True Then
                                            GoTo NextLine
                                        End If

                                        bAutoFile = False
                                        ' Same preset for "Private Folder". When it is True, the
                                        ' post goes to the folder named by the contact's
                                        ' PrivateEntryID and PrivateStoreID, or to "Notes" if that
                                        ' lookup yields nothing.
                                        bAutoFile = olCont.UserProperties("Private Folder").Value
                                        If bAutoFile = True Then

                                            oEmail = Nothing
                                            oEmail = oApp.Session.GetFolderFromID(olCont.UserProperties("PrivateEntryID").Value, olCont.UserProperties("PrivateStoreID").Value)

                                            If TypeName(oEmail) = "Nothing" Then oEmail = oProf.Folders("Notes")
                                        End If

                                        ' The comparison is by Name only, so any destination named
                                        ' like the default Inbox, in any store, is redirected to
                                        ' "Notes". This also applies to a private folder.
                                        If oEmail.Name = oApp.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Name Then
                                            oEmail = oProf.Folders("Notes")
                                        End If

                                        ' The post is created in the chosen folder. It is filled
                                        ' from the contact (IDs, manager, team, alignment, company
                                        ' and full name) and from olAux: subject, HTML body,
                                        ' sender and SentOn. NoteID records the sent message's
                                        ' EntryID.
                                        olPost = oEmail.Items.Add("IPM.Post.Note")
                                        olPost.UserProperties("AccountID").Value = olCont.UserProperties("AccountID").Value
                                        olPost.UserProperties("ContactID").Value = olCont.UserProperties("ContactID").Value
                                        olPost.UserProperties("Account Manager").Value = olCont.UserProperties("Account Manager").Value
                                        olPost.UserProperties("Team").Value = olCont.UserProperties("Team").Value
                                        olPost.UserProperties("Alignment").Value = olCont.UserProperties("Alignment").Value
                                        olPost.UserProperties("Account Name").Value = olCont.CompanyName
                                        olPost.UserProperties("Contact Name").Value = olCont.FullName
                                        olPost.UserProperties("Type").Value = "Email (Sent)(STARTUP)"
                                        olPost.UserProperties("NoteID").Value = olAux.EntryID
                                        olPost.Subject = olAux.Subject
                                        olPost.HTMLBody = olAux.htmlBody
                                        olPost.UserProperties("Activity Date").Value = olAux.SentOn
                                        olPost.UserProperties("Original Sender").Value = olAux.SenderName
                                        olPost.UserProperties("Original Sent Time").Value = olAux.SentOn

                                        Dim regKey As Microsoft.Win32.RegistryKey
                                        ' CreateSubKey opens the key, or creates it if absent. An
                                        ' empty or missing OneDrivePath turns off file export, and
                                        ' the message is then attached to the post instead.
                                        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                                        Dim strTemp As String = ""
                                        strTemp = regKey.GetValue("OneDrivePath", "")
                                        regKey.Close()
                                        If strTemp <> "" Then
                                            ' The subfolder is the account name, or the contact
                                            ' name when the account name is blank, with unwanted
                                            ' path characters turned into spaces. The double-space
                                            ' collapse runs once and before later replacements, so
                                            ' new runs of spaces survive. For example, "Alpha &
                                            ' Co." becomes "Alpha   Co" after & and . turn into
                                            ' spaces and Trim runs, and it is stored as "\Alpha
                                            ' Co\".
                                            strOneDriveLocation = Trim(olPost.UserProperties("Account Name").Value)
                                            If strOneDriveLocation = "" Then
                                                strOneDriveLocation = Trim(olPost.UserProperties("Contact Name").Value)
                                            End If
                                            strOneDriveLocation = Replace(strOneDriveLocation, "'", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ":", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "\", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "/", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "'", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ",", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "  ", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "?", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "&", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "*", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, vbCrLf, " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, vbTab, " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "#", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "!", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "+", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "|", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "=", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "$", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "@", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ">", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "<", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "`", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, Chr(34), " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "%", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "~", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ".", " ")
                                            strOneDriveLocation = Trim(strOneDriveLocation)
                                            strOneDriveLocation = "\" & strOneDriveLocation & "\"
                                        End If


                                        If strTemp <> "" Then
                                            ' strTemp becomes OneDrivePath followed by the wrapped
                                            ' subfolder, such as the configured path plus "\Alpha
                                            ' Co\".
                                            strTemp = strTemp & strOneDriveLocation
                                        End If

                                        ' CreateDirectory also creates any missing parent folders.
                                        ' When strTemp is empty, Exists returns False, and both
                                        ' CreateDirectory and GetFiles raise errors that Resume
                                        ' Next swallows. dcount keeps its old value, and the empty
                                        ' strTemp still routes the message to the attachment path
                                        ' below.
                                        If Not System.IO.Directory.Exists(strTemp) Then

                                            System.IO.Directory.CreateDirectory(strTemp)

                                        End If
                                        dcount = System.IO.Directory.GetFiles(strTemp, "*.eml").Count()

                                        ' A folder holding more than 49990 .eml files receives no
                                        ' more. Clearing strTemp sends this message to the
                                        ' attachment path instead.
                                        If dcount > 49990 Then
                                            strTemp = ""
                                        End If


                                        If strTemp <> "" Then

                                            ' The name is built from the account name, "-Sent-",
                                            ' the contact name, the subject and ReceivedTime as
                                            ' text. Path-unsafe characters and parentheses become
                                            ' spaces. Periods are replaced too, so the only dot in
                                            ' the saved file is the one before "eml".
                                            strFileName = Trim(olPost.UserProperties("Account Name").Value) & "-Sent-" & olPost.UserProperties("Contact Name").Value & "-" & olAux.Subject & "-" & CStr(olAux.ReceivedTime)
                                            strFileName = Replace(strFileName, ":", " ")
                                            strFileName = Replace(strFileName, "\", " ")
                                            strFileName = Replace(strFileName, "/", " ")
                                            strFileName = Replace(strFileName, "'", " ")
                                            strFileName = Replace(strFileName, ",", " ")
                                            strFileName = Replace(strFileName, ".", " ")
                                            strFileName = Replace(strFileName, "  ", " ")
                                            strFileName = Replace(strFileName, "?", " ")
                                            strFileName = Replace(strFileName, "&", " ")
                                            strFileName = Replace(strFileName, "*", " ")
                                            strFileName = Replace(strFileName, vbCrLf, " ")
                                            strFileName = Replace(strFileName, vbTab, " ")
                                            strFileName = Replace(strFileName, "#", " ")
                                            strFileName = Replace(strFileName, "!", " ")
                                            strFileName = Replace(strFileName, "+", " ")
                                            strFileName = Replace(strFileName, "|", " ")
                                            strFileName = Replace(strFileName, "=", " ")
                                            strFileName = Replace(strFileName, "$", " ")
                                            strFileName = Replace(strFileName, "@", " ")
                                            strFileName = Replace(strFileName, "`", " ")
                                            strFileName = Replace(strFileName, Chr(34), " ")
                                            strFileName = Replace(strFileName, "~", " ")
                                            strFileName = Replace(strFileName, "(", " ")
                                            strFileName = Replace(strFileName, ")", " ")
                                            ' Caps strTemp plus the name at 250 characters. For
                                            ' example, a 60-character strTemp with a 210-character
                                            ' name gives 270, so icnt is 20 and the name is cut to
                                            ' 190. The separator and ".eml" added in the SaveAs
                                            ' call come on top of that.
                                            If Len(strTemp & strFileName) >= 250 Then
                                                Dim icnt As Int16
                                                icnt = Len(strTemp & strFileName) - 250
                                                strFileName = Mid(strFileName, 1, Len(strFileName) - icnt)
                                            End If

                                            Err.Clear()
                                            ' SaveAs with olRFC822 writes the message as an .eml
                                            ' file. On failure, the Outlook item is attached to
                                            ' the post instead; type 1 is olByValue, a full copy.
                                            ' On success, the post stores only the path relative
                                            ' to OneDrivePath in OneDriveAttachment.
                                            olAux.SaveAs(strTemp & "\" & strFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                                            If Err.Number <> 0 Then
                                                oWriter.WriteLine("Error saving file: " & Err.Description & " - Record: " & CStr(lngNum))
                                                vAttach = olPost.Attachments
                                                vAttach.Add(oMail, System.Reflection.Missing.Value, 1)
                                            Else
                                                ' The stored value starts with the wrapped
                                                ' subfolder, for example "\Alpha   Co\" followed by
                                                ' the file name and ".eml", so it does not depend on
                                                ' the value of OneDrivePath.
                                                olPost.UserProperties("OneDriveAttachment").Value = strOneDriveLocation + strFileName + ".eml"
                                            End If
                                        Else
                                            ' With no export folder, or a folder at its file
                                            ' limit, the message is attached to the post by value.
                                            vAttach = olPost.Attachments
                                            vAttach.Add(oMail, System.Reflection.Missing.Value, 1)
                                        End If

                                        Err.Clear()
                                        oWriter.WriteLine("Saving Email: " & olCont.FullName & " " & olPost.Subject & " - Record: " & CStr(lngNum))
                                        ' If the post fails, it is logged and the message below
                                        ' is left unmarked for this recipient.
                                        olPost.Post()

                                        ' Jumping to NextLine also skips the release of olCont,
                                        ' vAttach and olPost for this recipient. These are
                                        ' overwritten by the next recipient or released at
                                        ' NextMail.
                                        If Err.Number <> 0 Then
                                            oWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & CStr(lngNum))
                                            GoTo NextLine
                                        End If

                                        ' The marking sets a completed flag only when no flag
                                        ' exists, replaces the flag text, and writes a non-empty
                                        ' BillingInformation. The run's filter tests that
                                        ' BillingInformation to exclude the message from later
                                        ' runs.
                                        If olAux.FlagStatus = OlFlagStatus.olNoFlag Then olAux.FlagStatus = OlFlagStatus.olFlagComplete
                                        olAux.FlagRequest = "SO-Sent eMail Auto Filed"
                                        olAux.BillingInformation = "SO Auto Filed (SENT STARTUP)"


                                        Err.Clear()
                                        ' A failed save is logged, but the post already exists. If
                                        ' the message then stays unmarked, any later run whose
                                        ' date still covers it creates another post.
                                        olAux.Save()

                                        If Err.Number <> 0 Then
                                            oWriter.WriteLine("Error updating email: " & Err.Description & " - Record: " & CStr(lngNum))
                                        End If

                                    Else
                                        ' Logged with the address that was searched; the message
                                        ' stays unmarked unless another recipient matched.
                                        oWriter.WriteLine("Contact NOT Found: " & strEmail & " - Record: " & CStr(lngNum))
                                    End If
                                Case Else
                                    olAddress = olAux.Sender
                                    strEmail = Trim(olAddress.Fields(&H39FE001E))
                                    strLastName = Trim(olAddress.Fields(&H3003001E))
                                    sSearch = buildSearch(strEmail, "Email1Address") & " Or " & buildSearch(strEmail, "Email2Address") & " Or " & buildSearch(strEmail, "Email3Address")
                                    If strLastName <> "" Then
                                        sSearch = sSearch & " Or " & buildSearch(strLastName, "Email1Address") & " Or " & buildSearch(strLastName, "Email2Address") & " Or " & buildSearch(strLastName, "Email3Address")
                                    End If
                                    olCont = oContacts.Items.Find(sSearch)

                                    If TypeName(olCont) = "ContactItem" Then
                                        oWriter.WriteLine("Contact Found: " & olCont.FullName & " - Record: " & CStr(lngNum))

                                        bAutoFile = False
                                        bAutoFile = olCont.UserProperties("Do Not Autofile").Value
                                        If bAutoFile = True Then
                                            GoTo NextLine
                                        End If

                                        bAutoFile = False
                                        bAutoFile = olCont.UserProperties("Private Folder").Value
                                        If bAutoFile = True Then
                                            oEmail = Nothing
                                            oEmail = oApp.Session.GetFolderFromID(olCont.UserProperties("PrivateEntryID").Value, olCont.UserProperties("PrivateStoreID").Value)
                                            If TypeName(oEmail) = "Nothing" Then oEmail = oProf.Folders("Notes")
                                        End If

                                        olPost = oEmail.Items.Add("IPM.Post.Note")
                                        olPost.UserProperties("AccountID").Value = olCont.UserProperties("AccountID").Value
                                        olPost.UserProperties("ContactID").Value = olCont.UserProperties("ContactID").Value
                                        olPost.UserProperties("Account Manager").Value = olCont.UserProperties("Account Manager").Value
                                        olPost.UserProperties("Team").Value = olCont.UserProperties("Team").Value
                                        olPost.UserProperties("Alignment").Value = olCont.UserProperties("Alignment").Value
                                        olPost.UserProperties("Account Name").Value = olCont.CompanyName
                                        olPost.UserProperties("Contact Name").Value = olCont.FullName
                                        olPost.UserProperties("Type").Value = "Email (Sent)(STARTUP)"
                                        olPost.UserProperties("NoteID").Value = olAux.EntryID
                                        olPost.Subject = olAux.Subject
                                        olPost.HTMLBody = olAux.htmlBody
                                        olPost.UserProperties("Activity Date").Value = olAux.SentOn
                                        olPost.UserProperties("Original Sender").Value = olAux.SenderName
                                        olPost.UserProperties("Original Sent Time").Value = olAux.SentOn

                                        Dim regKey As Microsoft.Win32.RegistryKey
                                        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                                        Dim strTemp As String = ""
                                        strTemp = regKey.GetValue("OneDrivePath", "")
                                        regKey.Close()
                                        If strTemp <> "" Then
                                            strOneDriveLocation = Trim(olPost.UserProperties("Account Name").Value)
                                            If strOneDriveLocation = "" Then
                                                strOneDriveLocation = Trim(olPost.UserProperties("Contact Name").Value)
                                            End If
                                            strOneDriveLocation = Replace(strOneDriveLocation, "'", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ":", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "\", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "/", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "'", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ",", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "  ", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "?", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "&", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "*", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, vbCrLf, " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, vbTab, " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "#", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "!", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "+", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "|", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "=", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "$", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "@", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ">", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "<", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "`", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, Chr(34), " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "%", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, "~", " ")
                                            strOneDriveLocation = Replace(strOneDriveLocation, ".", " ")
                                            strOneDriveLocation = Trim(strOneDriveLocation)
                                            strOneDriveLocation = "\" & strOneDriveLocation & "\"
                                        End If
                                        If strTemp <> "" Then
                                            strTemp = strTemp & strOneDriveLocation
                                        End If

                                        If Not System.IO.Directory.Exists(strTemp) Then

                                            System.IO.Directory.CreateDirectory(strTemp)

                                        End If
                                        dcount = System.IO.Directory.GetFiles(strTemp, "*.eml").Count()

                                        If dcount > 49990 Then
                                            strTemp = ""
                                        End If


                                        If strTemp <> "" Then
                                            strFileName = Trim(olPost.UserProperties("Account Name").Value) & "-Sent-" & olPost.UserProperties("Contact Name").Value & "-" & olAux.Subject & "-" & CStr(olAux.SentOn)
                                            strFileName = Replace(strFileName, ":", " ")
                                            strFileName = Replace(strFileName, "\", " ")
                                            strFileName = Replace(strFileName, "/", " ")
                                            strFileName = Replace(strFileName, "'", " ")
                                            strFileName = Replace(strFileName, ",", " ")
                                            strFileName = Replace(strFileName, ".", " ")
                                            strFileName = Replace(strFileName, "  ", " ")
                                            strFileName = Replace(strFileName, "?", " ")
                                            strFileName = Replace(strFileName, "&", " ")
                                            strFileName = Replace(strFileName, "*", " ")
                                            strFileName = Replace(strFileName, vbCrLf, " ")
                                            strFileName = Replace(strFileName, vbTab, " ")
                                            strFileName = Replace(strFileName, "#", " ")
                                            strFileName = Replace(strFileName, "!", " ")
                                            strFileName = Replace(strFileName, "+", " ")
                                            strFileName = Replace(strFileName, "|", " ")
                                            strFileName = Replace(strFileName, "=", " ")
                                            strFileName = Replace(strFileName, "$", " ")
                                            strFileName = Replace(strFileName, "@", " ")
                                            strFileName = Replace(strFileName, "`", " ")
                                            strFileName = Replace(strFileName, Chr(34), " ")
                                            strFileName = Replace(strFileName, "~", " ")
                                            strFileName = Replace(strFileName, "(", " ")
                                            strFileName = Replace(strFileName, ")", " ")

                                            If Len(strTemp & strFileName) >= 250 Then
                                                Dim icnt As Int16
                                                icnt = Len(strTemp & strFileName) - 250
                                                strFileName = Mid(strFileName, 1, Len(strFileName) - icnt)
                                            End If

                                            Err.Clear()
                                            olAux.SaveAs(strTemp & "\" & strFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                                            If Err.Number <> 0 Then
                                                oWriter.WriteLine("Error saving file: " & Err.Description & " - Record: " & CStr(lngNum))
                                                vAttach = olPost.Attachments
                                                vAttach.Add(oMail, System.Reflection.Missing.Value, 1)
                                            Else
                                                olPost.UserProperties("OneDriveAttachment").Value = strOneDriveLocation + strFileName + ".eml"
                                            End If
                                        Else
                                            vAttach = olPost.Attachments
                                            vAttach.Add(oMail, System.Reflection.Missing.Value, 1)
                                        End If

                                        Err.Clear()
                                        oWriter.WriteLine("Saving Email: " & olCont.FullName & " " & olPost.Subject & " - Record: " & CStr(lngNum))
                                        olPost.Post()

                                        If Err.Number <> 0 Then
                                            oWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & CStr(lngNum))
                                            GoTo NextLine
                                        End If

                                        If olAux.FlagStatus = OlFlagStatus.olNoFlag Then olAux.FlagStatus = OlFlagStatus.olFlagComplete
                                        olAux.FlagRequest = "SO-Sent eMail Auto Filed"
                                        olAux.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                                        olAux.Save()
                                        olAddress = Nothing
                                    Else
                                        oWriter.WriteLine("Contact NOT Found: " & strEmail & " - Record: " & CStr(lngNum))
                                    End If
                            End Select
                        ' Non-SMTP recipients are filed only when SaveExchangeEmail is "1"; any
                        ' other value skips the recipient.
                        Case Else
                            If strSaveExchangeEmail <> "1" Then GoTo NextLine
                            ' Proceeds when either the recipient's type or the sender's type, read
                            ' through SCA_PR_SENDER_ADDRTYPE, is "EX". The recipient's field at
                            ' &H39FE001E must also be non-empty, or the recipient is skipped.
                            If UCase(olAddress.Fields(&H3002001E)) = "EX" Or UCase(olAux.Fields(SCA_PR_SENDER_ADDRTYPE)) = "EX" Then
                                strEmail = Trim(olAddress.Fields(&H39FE001E))
                                strLastName = Trim(olAddress.Fields(&H3003001E))
                                If strEmail = "" Then GoTo NextLine
                                ' Only the first such recipient gets through per message. The
                                ' search below uses the sender, so every later Exchange recipient
                                ' would find the same contact.
                                If bEX Then GoTo NextLine
                                bEX = True
                                ' From here the message is matched by its sender, not by the
                                ' recipient. buildSearch is called for Email1Address,
                                ' Email2Address and Email3Address with the sender's &H39FE001E
                                ' value. When the &H3003001E value is non-empty, three more calls
                                ' use that value, and all results are joined with Or.
                                olAddress = olAux.Sender
                                strEmail = Trim(olAddress.Fields(&H39FE001E))
                                strLastName = Trim(olAddress.Fields(&H3003001E))
                                sSearch = buildSearch(strEmail, "Email1Address") & " Or " & buildSearch(strEmail, "Email2Address") & " Or " & buildSearch(strEmail, "Email3Address")
                                If strLastName <> "" Then
                                    sSearch = sSearch & " Or " & buildSearch(strLastName, "Email1Address") & " Or " & buildSearch(strLastName, "Email2Address") & " Or " & buildSearch(strLastName, "Email3Address")
                                End If
                                ' Only "Account Contacts" is searched in this branch; there is no
                                ' "Leads" fallback.
                                olCont = oContacts.Items.Find(sSearch)

                                If TypeName(olCont) = "ContactItem" Then
                                    oWriter.WriteLine("Contact Found: " & olCont.FullName & " - Record: " & CStr(lngNum))

                                    bAutoFile = False
                                    bAutoFile = olCont.UserProperties("Do Not Autofile").Value
                                    If bAutoFile = True Then GoTo NextLine
                                    ' Unlike the SMTP branch, this one does not apply "Private
                                    ' Folder"; it posts to the default folder in oEmail.
                                    olPost = oEmail.Items.Add("IPM.Post.Note")
                                    olPost.UserProperties("AccountID").Value = olCont.UserProperties("AccountID").Value
                                    olPost.UserProperties("ContactID").Value = olCont.UserProperties("ContactID").Value
                                    olPost.UserProperties("Account Manager").Value = olCont.UserProperties("Account Manager").Value
                                    olPost.UserProperties("Team").Value = olCont.UserProperties("Team").Value
                                    olPost.UserProperties("Alignment").Value = olCont.UserProperties("Alignment").Value
                                    olPost.UserProperties("Account Name").Value = olCont.CompanyName
                                    olPost.UserProperties("Contact Name").Value = olCont.FullName
                                    olPost.UserProperties("Type").Value = "Email (Sent)(STARTUP)"
                                    olPost.UserProperties("NoteID").Value = olAux.EntryID
                                    olPost.Subject = olAux.Subject
                                    ' The post gets the plain-text Body with two line breaks in
                                    ' front, rather than the HTML body used in the SMTP branch.
                                    olPost.Body = vbCrLf & vbCrLf & olAux.Body
                                    olPost.UserProperties("Activity Date").Value = olAux.SentOn
                                    olPost.UserProperties("Original Sender").Value = olAux.SenderName
                                    olPost.UserProperties("Original Sent Time").Value = olAux.SentOn

                                    Dim regKey As Microsoft.Win32.RegistryKey
                                    ' Export follows the same steps as the SMTP branch: the
                                    ' OneDrivePath value, subfolder cleanup, the 49990-file limit
                                    ' and the 250-character cut.
                                    regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                                    Dim strTemp As String = ""
                                    strTemp = regKey.GetValue("OneDrivePath", "")
                                    regKey.Close()
                                    If strTemp <> "" Then
                                        strOneDriveLocation = Trim(olPost.UserProperties("Account Name").Value)
                                        If strOneDriveLocation = "" Then
                                            strOneDriveLocation = Trim(olPost.UserProperties("Contact Name").Value)
                                        End If
                                        strOneDriveLocation = Replace(strOneDriveLocation, "'", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, ":", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "\", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "/", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "'", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, ",", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "  ", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "?", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "&", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "*", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, vbCrLf, " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, vbTab, " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "#", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "!", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "+", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "|", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "=", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "$", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "@", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, ">", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "<", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "`", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, Chr(34), " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "%", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, "~", " ")
                                        strOneDriveLocation = Replace(strOneDriveLocation, ".", " ")
                                        strOneDriveLocation = Trim(strOneDriveLocation)
                                        strOneDriveLocation = "\" & strOneDriveLocation & "\"
                                    End If
                                    If strTemp <> "" Then
                                        strTemp = strTemp & strOneDriveLocation
                                    End If

                                    If Not System.IO.Directory.Exists(strTemp) Then

                                        System.IO.Directory.CreateDirectory(strTemp)

                                    End If
                                    dcount = System.IO.Directory.GetFiles(strTemp, "*.eml").Count()

                                    If dcount > 49990 Then
                                        strTemp = ""
                                    End If


                                    If strTemp <> "" Then
                                        ' The name has no "-Sent-" part and uses SentOn for the
                                        ' time. SaveAs below joins strTemp and the name directly,
                                        ' relying on the trailing backslash of the wrapped
                                        ' subfolder.
                                        strFileName = Trim(olPost.UserProperties("Account Name").Value) & "-" & olPost.UserProperties("Contact Name").Value & "-" & olAux.Subject & "-" & CStr(olAux.SentOn)
                                        strFileName = Replace(strFileName, ":", " ")
                                        strFileName = Replace(strFileName, ":", " ")
                                        strFileName = Replace(strFileName, "\", " ")
                                        strFileName = Replace(strFileName, "/", " ")
                                        strFileName = Replace(strFileName, "'", " ")
                                        strFileName = Replace(strFileName, ",", " ")
                                        strFileName = Replace(strFileName, ".", " ")
                                        strFileName = Replace(strFileName, "  ", " ")
                                        strFileName = Replace(strFileName, "?", " ")
                                        strFileName = Replace(strFileName, "&", " ")
                                        strFileName = Replace(strFileName, "*", " ")
                                        strFileName = Replace(strFileName, vbCrLf, " ")
                                        strFileName = Replace(strFileName, vbTab, " ")
                                        strFileName = Replace(strFileName, "#", " ")
                                        strFileName = Replace(strFileName, "!", " ")
                                        strFileName = Replace(strFileName, "+", " ")
                                        strFileName = Replace(strFileName, "|", " ")
                                        strFileName = Replace(strFileName, "=", " ")
                                        strFileName = Replace(strFileName, "$", " ")
                                        strFileName = Replace(strFileName, "@", " ")
                                        strFileName = Replace(strFileName, "`", " ")
                                        strFileName = Replace(strFileName, Chr(34), " ")
                                        strFileName = Replace(strFileName, "~", " ")
                                        strFileName = Replace(strFileName, "(", " ")
                                        strFileName = Replace(strFileName, ")", " ")

                                        If Len(strTemp & strFileName) >= 250 Then
                                            Dim icnt As Int16
                                            icnt = Len(strTemp & strFileName) - 250
                                            strFileName = Mid(strFileName, 1, Len(strFileName) - icnt)
                                        End If

                                        Err.Clear()
                                        olAux.SaveAs(strTemp & strFileName & ".eml", Redemption.rdoSaveAsType.olRFC822)
                                        If Err.Number <> 0 Then
                                            oWriter.WriteLine("Error saving file: " & Err.Description & " - Record: " & CStr(lngNum))
                                            vAttach = olPost.Attachments
                                            vAttach.Add(oMail, System.Reflection.Missing.Value, 1)
                                        Else
                                            olPost.UserProperties("OneDriveAttachment").Value = strOneDriveLocation + strFileName + ".eml"
                                        End If
                                    Else
                                        vAttach = olPost.Attachments
                                        vAttach.Add(oMail, System.Reflection.Missing.Value, 1)
                                    End If

                                    Err.Clear()
                                    oWriter.WriteLine("Saving Email: " & olCont.FullName & " " & olPost.Subject & " - Record: " & CStr(lngNum))
                                    olPost.Post()

                                    If Err.Number <> 0 Then
                                        oWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & CStr(lngNum))
                                        GoTo NextLine
                                    End If

                                    ' Same marking as the SMTP branch, but the result of this Save
                                    ' is neither checked nor logged.
                                    If olAux.FlagStatus = OlFlagStatus.olNoFlag Then olAux.FlagStatus = OlFlagStatus.olFlagComplete
                                    olAux.FlagRequest = "SO-Sent eMail Auto Filed"
                                    olAux.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                                    olAux.Save()
                                    olAddress = Nothing
                                Else
                                    oWriter.WriteLine("Contact NOT Found: " & strEmail & " - Record: " & CStr(lngNum))
                                End If
                            End If
                    End Select
                    ' Releases the per-recipient references when a branch runs to its end; every
                    ' GoTo NextLine bypasses these three lines.
                    olCont = Nothing
                    vAttach = Nothing
                    olPost = Nothing
' Target of every recipient-level skip; control continues with the next recipient.
NextLine:
                Next
            End If
' Target of the sensitivity skip and the normal end of each message. References tied to this
' message are dropped, and DoEvents lets the host process pending window messages between items so
' the interface stays responsive during a long run.
NextMail:
            olCont = Nothing
            vAttach = Nothing
            olPost = Nothing
            olAux = Nothing
            System.Windows.Forms.Application.DoEvents()
            lngRec = lngRec + 1
        Next

        ' The ending line logs the count of the restricted collection as it is read at this point.
        oWriter.WriteLine("Ending Process FileSentItems: " & CStr(Now) & " - Records: " & CStr(oFiltered.Count))
        oJournal = Nothing
        oItems = Nothing
        oFiltered = Nothing
        oFolder = Nothing
        vAttach = Nothing
        oEmail = Nothing
        olPost = Nothing
        olCont = Nothing
        olNote = Nothing
        oContacts = Nothing
        oProf = Nothing
        oWriter.Close()
        ' Stores Now only after a complete pass, written as text that the next run cuts at the
        ' first space to get the date. Because the next filter starts at midnight of that date,
        ' messages from earlier days that stayed unmarked are not picked up again.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileSentRunDate", Now)
ExitHere:
        ' Releases every COM reference held in locals, including the RDO session, before
        ' returning.
        oSession = Nothing
        oMail = Nothing
        olRec = Nothing
        olAux = Nothing
        olMail = Nothing
        olPost = Nothing
        olCont = Nothing
        olNote = Nothing
        oContacts = Nothing
        oProf = Nothing
        olInspector = Nothing
        olAddress = Nothing
        olExplorer = Nothing
        vTemp = Nothing
        oJournal = Nothing
        oItems = Nothing
        oFiltered = Nothing
        oFolder = Nothing
        Rdo = Nothing
        oNamespace = Nothing
        oLeadContact = Nothing
        vAttach = Nothing
        oEmail = Nothing
        Exit Sub
ReportError:
        ' Shows the current error number and description in a critical message box, then goes to
        ' ExitHere to release all references.
        MsgBox(Err.Number & " - " & Err.Description, MsgBoxStyle.Critical, "SalesOutlook")
        GoTo ExitHere
    End Sub

End Module
