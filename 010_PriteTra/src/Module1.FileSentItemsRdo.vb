' Files recently sent Outlook mail against account contacts. It restricts the default Sent Items
' folder to plain notes that have no billing information and were received on or after the date
' kept in the FileSentRunDate registry value. Each message is wrapped as a Redemption RDO object,
' and each of its recipients is looked up in the "Account Contacts" folder under "Account
' Profiles". For every matching contact it posts an "IPM.Post.Note" into the account's email,
' notes or private folder and copies the contact's account fields onto it. It then either saves
' the mail as an .eml file under the folder named by the OneDrivePath registry value, or attaches
' the mail to the post. Finally it marks the mail by setting its billing information, which the
' next run's filter excludes, and writes the run date back once the loop ends.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Module Module1

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are the SalesOutlook registry values
    ''' FileSentRunDate, SaveExchangeEmail and OneDrivePath, plus the module's
    ''' GetSpecialFolderLocation, GetFolderId, GetStoreID and buildSearch helpers; its outputs are
    ''' posts, .eml files, updated sent mail, a log and a new run date.
    ''' </summary>
    Public Sub FileSentItemsRDO()
        Dim oNameSpace As Outlook.NameSpace
        Dim blnAccountsStartup As Boolean
        Dim strLogFile As String
        Dim oFolder As Outlook.MAPIFolder
        ' Holds the cleaned "\name\" subfolder for the current contact; it is declared for the
        ' whole method and is only reassigned when OneDrivePath is set, so it keeps its last value
        ' between recipients.
        Dim strOneDrivePathSpecial As String = ""
        ' Number of .eml files already in the target subfolder, compared against 49990 to decide
        ' between saving a file and attaching the mail.
        Dim dblFileCount As Double = 0
        ' From here on any failing statement is skipped and execution continues with the next one,
        ' so lookups are judged by TypeName or Err.Number rather than by catching exceptions.
        On Error Resume Next
        strLogFile = GetSpecialFolderLocation()
        strLogFile = strLogFile & "\FileSentItems.log"
        ' Deleting the old log and opening the writer with append set to False means each run
        ' starts a fresh FileSentItems.log; if no log exists, the failed Kill is simply skipped.
        Kill(strLogFile)

        Dim fs As StreamWriter
        fs = My.Computer.FileSystem.OpenTextFileWriter(strLogFile, False)
        fs.WriteLine("Starting Process FileSentItems: " & Now)

        Dim oApp As Outlook.Application
        oApp = CreateObject("Outlook.Application")
        ' TypeName is logged so the log shows whether Outlook was obtained; a failed CreateObject
        ' leaves the variable Nothing and logs "Nothing".
        fs.WriteLine("Outlook: " & TypeName(oApp))

        Dim oRDOSession As Redemption.RDOSession
        ' The RDO session is created through this ProgID and is used only to wrap each Outlook
        ' mail item, so later property reads and SaveAs on the mail go through Redemption.
        oRDOSession = CreateObject("SalesOutlookOMG.RDOSession")
        oRDOSession.Logon(, , , True, , True)
        fs.WriteLine("Session: " & TypeName(oRDOSession))

        Dim strFirstDate As String
        ' Reads the last run stamp and keeps only the text before its first space, which is the
        ' date part of the date-time this method writes at its end.
        strFirstDate = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileSentRunDate", "")
        strFirstDate = Mid(strFirstDate, 1, InStr(strFirstDate, " ") - 1)
        Dim dteFirstDate As Date
        ' The date is parsed and rebuilt as zero-padded month/day/year for the filter literal; for
        ' example month 3 and day 7 become "03" and "07", giving "03/07/" followed by the
        ' four-digit year.
        dteFirstDate = CDate(strFirstDate)
        Dim strYear As String
        strYear = Year(dteFirstDate)
        Dim strMonth As String
        If Month(dteFirstDate) < 10 Then
            strMonth = "0" & (Month(dteFirstDate))
        Else
            strMonth = Month(dteFirstDate)
        End If
        Dim strDay As String
        If DateAndTime.Day(dteFirstDate) < 10 Then
            strDay = "0" & DateAndTime.Day(dteFirstDate)
        Else
            strDay = DateAndTime.Day(dteFirstDate)
        End If
        strFirstDate = strMonth & "/" & strDay & "/" & strYear
        Dim strSaveExchangeEmail As String

        ' Read once for the whole run; only the value "1" lets non-SMTP (Exchange) recipients be
        ' filed in the last branch of the recipient loop.
        strSaveExchangeEmail = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")


        Dim oOLSentItem As Outlook.Folder
        oOLSentItem = oApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)

        Dim oSentItem As Object
        ' The filter keeps only mail whose billing information is null or empty, so messages this
        ' routine has already marked at the end of a filing are excluded on later runs.
        Dim strCriteria As String = "@SQL=(""urn:schemas:contacts:billinginformation"" IS NULL OR ""urn:schemas:contacts:billinginformation"" = '')"
        ' Received date must be on or after the start of the stored run day, so mail from earlier
        ' in that day is seen again but is filtered out by its billing information if it was
        ' already filed.
        strCriteria = strCriteria & " AND ""urn:schemas:httpmail:datereceived"" >= '" & strFirstDate & "'"
        ' The third condition compares this message-class property to 'IPM.Note', so replies,
        ' meeting items and other classes are left out of the set before the loop.
        strCriteria = strCriteria & " AND ""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Note'"
        oSentItem = oOLSentItem.Items.Restrict(strCriteria)
        fs.WriteLine("SentItems: " & TypeName(oSentItem))
        ' Logs the start date and the number of restricted items the loop will walk.
        fs.WriteLine("Date: " & strFirstDate & " - Items to Search: " & oSentItem.Count)

        Dim oAccountsFolder As Outlook.MAPIFolder

        ' The accounts root is resolved by the module's GetFolderId and GetStoreID helpers; its
        ' subfolders supply both the contacts to match and the folder that receives the posts.
        oAccountsFolder = oApp.Session.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID)

        Dim oAccountsContactFolder As Outlook.MAPIFolder
        oAccountsContactFolder = oAccountsFolder.Folders("Account Contacts")

        Dim oInboxFolder As Outlook.MAPIFolder
        ' Prefers the "Email" subfolder and falls back to "Notes"; a missing folder leaves the
        ' variable Nothing under On Error Resume Next, which TypeName reports as "Nothing".
        oInboxFolder = oAccountsFolder.Folders("Email")
        If TypeName(oInboxFolder) = "Nothing" Then
            oInboxFolder = oAccountsFolder.Folders("Notes")
        End If
        ' With no target folder the method closes the log and returns before the run date is
        ' written, so the next run starts from the same date.
        If TypeName(oInboxFolder) = "Nothing" Then
            fs.Close()
            Exit Sub
        End If
        ' A target folder with no custom fields also ends the run early, since every post created
        ' below is filled through named user properties.
        If oInboxFolder.UserDefinedProperties.Count = 0 Then
            fs.Close()
            Exit Sub
        End If
        ' Remembers the accounts target folder so each recipient can start from it again after a
        ' contact's private folder has replaced it.
        Dim oDefaultFolder As Outlook.MAPIFolder = oInboxFolder

        Dim strConditionalSearch As String
        Dim intRecs As Long
        Dim i As Long
        Dim intCnt As Long

        Dim oContactItem As Outlook.ContactItem
        Dim oFindContactItem As Outlook.ContactItem
        Dim oPostItem As Outlook.PostItem
        Dim oInspector As Outlook.Inspector
        Dim oExplorer As Outlook.Explorer
        Dim oMailItem As Outlook.MailItem
        Dim oSentMailItem As Outlook.MailItem
        Dim oItem As Object
        Dim oItems As Object
        Dim oRecips As Object

        Dim oCurItem As Object = Nothing
        Dim oCurRecip As Object = Nothing
        Dim oCurmail As Object = Nothing
        Dim oNewItem As Outlook.PostItem
        Dim oAttachments As Object
        Dim strCurEMail As String
        Dim strEx500Email As String
        Dim intCounter As Long

        ' Counts the restricted set once and walks it from the highest index down, so if a filed
        ' message leaves the restricted set, the lower indices still to be visited stay valid.
        intRecs = oSentItem.Count
        intCnt = 1
        For intCounter = intRecs To 1 Step -1
            ' Non-IPM.Note items and any sensitivity other than normal jump to Next1, which skips
            ' every recipient but still runs the per-message cleanup.
            If oSentItem.Item(intCounter).MessageClass <> "IPM.Note" Then
                GoTo Next1
            End If
            If oSentItem.Item(intCounter).Sensitivity <> Outlook.OlSensitivity.olNormal Then
                GoTo Next1
            End If
            ' Wraps the Outlook item as an RDO mail; every later read, SaveAs and Save on the
            ' message goes through this object.
            oCurmail = oRDOSession.GetRDOObjectFromOutlookObject(oSentItem.Item(intCounter))
            fs.WriteLine("oCurmail: " & TypeName(oCurmail))
            ' Each recipient is handled on its own, so a message sent to two matching contacts
            ' produces two posts and is marked and saved twice.
            For i = 1 To oCurmail.Recipients.Count
                strConditionalSearch = ""
                ' Resets the target for every recipient so a private folder chosen for the
                ' previous contact is not reused.
                oInboxFolder = oDefaultFolder
                Dim strSearcher As String = oCurmail.Recipients(i).Name
                ' Splits on the address entry type; SMTP recipients are handled here, while the
                ' Else further down handles Exchange "EX" entries only when SaveExchangeEmail is
                ' "1".
                If oCurmail.Recipients.Item(i).AddressEntry.type = "SMTP" Then
                    strCurEMail = oCurmail.Recipients(i).Address
                    ' A recipient with no address cannot be searched for, so it is logged and
                    ' skipped.
                    If strCurEMail = "" Then
                        fs.WriteLine("Current email: is BLANK")
                        Continue For
                    End If
                    If oCurmail.Recipients.Item(i).AddressEntry.type = "SMTP" Then
                        ' Builds a DASL query that matches the address as a substring (LIKE
                        ' '%address%') in three named contact properties; any apostrophe is
                        ' doubled so it stays inside the quoted literal. Because it is a substring
                        ' match, a longer stored value that contains the address also matches.
                        strConditionalSearch = "@SQL=" + """" + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" + """" + " Like " + "'%" + Replace(strCurEMail, "'", "''") + "%' OR " + """" + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" + """" + " Like " + "'%" + Replace(strCurEMail, "'", "''") + "%' OR " + """" + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" + """" + " Like " + "'%" + Replace(strCurEMail, "'", "''") + "%'"

                        Dim strDomain As String = ""
                        Dim oCurUser As Object
                        ' Takes the current user's SMTP address and keeps up to 100 characters
                        ' after the "@", trimmed, as the user's own domain.
                        oCurUser = CreateObject("SalesOutlookOMG.SafeCurrentUser")
                        strDomain = oCurUser.SmtpAddress
                        strDomain = Trim(Mid(strDomain, InStr(1, strDomain, "@") + 1, 100))
                        oCurUser = Nothing
                        Dim strSaveExchangeEmail1 As String
                        strSaveExchangeEmail1 = ""
                        ' Re-reads the same registry value per recipient into a separate variable
                        ' used only for the internal-mail test below.
                        strSaveExchangeEmail1 = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")

                        ' Only when the value is exactly "0" are recipients whose query text
                        ' contains the user's domain treated as internal and skipped; since the
                        ' query embeds the address, this is in effect a substring test on the
                        ' recipient address.
                        If strSaveExchangeEmail1 = "0" Then
                            If InStr(1, strConditionalSearch, strDomain) > 0 Then
                                fs.WriteLine("Internal email skip out: " & oCurmail.Recipients(i).Address)
                                Continue For
                            End If
                        End If
                        ' Items.Find returns the first item matching the query, or nothing when
                        ' there is no match.
                        oContactItem = oAccountsContactFolder.Items.Find(strConditionalSearch)

                        ' Testing the type name also rejects a match that is not a contact, such
                        ' as a distribution list stored in the same folder.
                        If TypeName(oContactItem) = "ContactItem" Then
                            fs.WriteLine("Contact Found: " & oContactItem.FullName & " - Record: " & intCounter)
                            ' The flag is reset to False before each read, so a failed property
                            ' read (skipped under On Error Resume Next) leaves False instead of
                            ' the previous recipient's value.
                            blnAccountsStartup = False
                            blnAccountsStartup = oContactItem.UserProperties.Item("Do Not Autofile").Value
                            ' Contacts marked "Do Not Autofile" are skipped for this recipient
                            ' only; other recipients of the same message are still processed.
                            If blnAccountsStartup = True Then
                                Continue For
                            End If
                            blnAccountsStartup = False
                            blnAccountsStartup = oContactItem.UserProperties.Item("Private Folder").Value
                            ' For a contact with "Private Folder" set, the post goes to the folder
                            ' given by the contact's stored PrivateEntryID and PrivateStoreID,
                            ' falling back to "Notes" if that folder cannot be opened.
                            If blnAccountsStartup = True Then
                                oInboxFolder = Nothing
                                oInboxFolder = oApp.Session.GetFolderFromID(oContactItem.UserProperties.Item("PrivateEntryID").Value, oContactItem.UserProperties.Item("PrivateStoreID").Value)
                                If TypeName(oInboxFolder) = "Nothing" Then
                                    oInboxFolder = oAccountsFolder.Folders("Notes")
                                End If
                            End If
                            ' If the chosen folder has the same name as the default Inbox it is
                            ' replaced by "Notes"; the comparison is by name only, not by folder
                            ' identity.
                            If oInboxFolder.Name = oApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
                                oInboxFolder = oAccountsFolder.Folders("Notes")
                            End If
                            ' Creates the post in the chosen folder; the fields below copy the
                            ' account identifiers from the contact and the subject, body and
                            ' timing from the sent mail.
                            oNewItem = oInboxFolder.Items.Add("IPM.Post.Note")
                            oNewItem.UserProperties.Item("AccountID").Value = oContactItem.UserProperties.Item("AccountID").Value
                            oNewItem.UserProperties.Item("ContactID").Value = oContactItem.UserProperties.Item("ContactID").Value
                            oNewItem.UserProperties.Item("Account Manager").Value = oContactItem.UserProperties.Item("Account Manager").Value
                            oNewItem.UserProperties.Item("Team").Value = oContactItem.UserProperties.Item("Team").Value
                            oNewItem.UserProperties.Item("Alignment").Value = oContactItem.UserProperties.Item("Alignment").Value
                            oNewItem.UserProperties.Item("Account Name").Value = oContactItem.CompanyName
                            oNewItem.UserProperties.Item("Contact Name").Value = oContactItem.FullName
                            ' Fixed marker for the type of activity created by this sent-mail
                            ' pass.
                            oNewItem.UserProperties.Item("Type").Value = "Email (Sent)(STARTUP)"
                            ' Stores the sent mail's EntryID on the post, linking the note back to
                            ' its source message.
                            oNewItem.UserProperties.Item("NoteID").Value = oCurmail.EntryID
                            oNewItem.Subject = oCurmail.Subject
                            oNewItem.HTMLBody = oCurmail.htmlbody
                            oNewItem.UserProperties.Item("Activity Date").Value = oCurmail.SentOn
                            oNewItem.UserProperties.Item("Original Sender").Value = oCurmail.SenderName
                            oNewItem.UserProperties.Item("Original Sent Time").Value = oCurmail.SentOn

                            ' CreateSubKey opens the key, or creates it if absent, so reading
                            ' OneDrivePath works even on a profile without the key; a missing
                            ' value yields the empty default.
                            Dim objRegSubKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")


                            Dim strOneDrivePath As String = ""

                            strOneDrivePath = objRegSubKey.GetValue("OneDrivePath", "")
                            objRegSubKey.Close()
                            ' Turns the account name, or the contact name when the account name is
                            ' blank, into a folder name. For example "A.B, Inc" loses its comma to
                            ' give "A.B  Inc", the double space collapses to "A.B Inc", the dot
                            ' then gives "A B Inc", and the result is wrapped as "\A B Inc\".
                            If strOneDrivePath <> "" Then

                                strOneDrivePathSpecial = Trim(oNewItem.UserProperties.Item("Account Name").Value)
                                If strOneDrivePathSpecial = "" Then
                                    strOneDrivePathSpecial = Trim(oNewItem.UserProperties.Item("Contact Name").Value)
                                End If
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "'", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ":", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "\", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "/", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "'", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ",", " ")
                                ' Double spaces are collapsed only once, at this point in the
                                ' sequence, so spaces produced by later replacements can still
                                ' leave runs of two or more.
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "  ", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "?", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "&", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "*", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, vbCrLf, " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, vbTab, " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "#", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "!", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "+", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "|", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "=", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "$", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "@", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ">", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "<", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "`", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, """", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "%", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "~", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ".", " ")
                                strOneDrivePathSpecial = Trim(strOneDrivePathSpecial)
                                strOneDrivePathSpecial = "\" & strOneDrivePathSpecial & "\"

                            End If

                            If strOneDrivePath <> "" Then
                                ' Appends the "\name\" subfolder, so the working path ends with a
                                ' backslash.
                                strOneDrivePath = strOneDrivePath & strOneDrivePathSpecial
                            End If
                            ' Creates the account subfolder on first use. With an empty path the
                            ' directory calls fail and are skipped, and the Else branch below
                            ' attaches the mail instead.
                            If Not Directory.Exists(strOneDrivePath) Then
                                Directory.CreateDirectory(strOneDrivePath)
                            End If

                            ' Once a subfolder holds more than 49990 .eml files, the path is
                            ' cleared so this mail is attached to the post rather than written as
                            ' another file.
                            dblFileCount = System.IO.Directory.GetFiles(strOneDrivePath, "*.eml").Count
                            If dblFileCount > 49990 Then
                                strOneDrivePath = ""
                            End If

                            If strOneDrivePath <> "" Then
                                Dim strCurSubject As String
                                ' The file name joins account name, "-Sent-", contact name,
                                ' subject and the mail's received time with hyphens, then replaces
                                ' characters that are not allowed or not wanted in file names with
                                ' spaces; brackets are replaced here but angle brackets and
                                ' percent signs are not.
                                strCurSubject = Trim(oNewItem.UserProperties.Item("Account Name").Value) & "-Sent-" & oNewItem.UserProperties.Item("Contact Name").Value & "-" & oCurmail.Subject & "-" & oCurmail.ReceivedTime
                                strCurSubject = Replace(strCurSubject, ":", " ")
                                strCurSubject = Replace(strCurSubject, "\", " ")
                                strCurSubject = Replace(strCurSubject, "/", " ")
                                strCurSubject = Replace(strCurSubject, "'", " ")
                                strCurSubject = Replace(strCurSubject, ",", " ")
                                strCurSubject = Replace(strCurSubject, ".", " ")
                                strCurSubject = Replace(strCurSubject, "  ", " ")
                                strCurSubject = Replace(strCurSubject, "?", " ")
                                strCurSubject = Replace(strCurSubject, "&", " ")
                                strCurSubject = Replace(strCurSubject, "*", " ")
                                strCurSubject = Replace(strCurSubject, vbCrLf, " ")
                                strCurSubject = Replace(strCurSubject, vbTab, " ")
                                strCurSubject = Replace(strCurSubject, "#", " ")
                                strCurSubject = Replace(strCurSubject, "!", " ")
                                strCurSubject = Replace(strCurSubject, "+", " ")
                                strCurSubject = Replace(strCurSubject, "|", " ")
                                strCurSubject = Replace(strCurSubject, "=", " ")
                                strCurSubject = Replace(strCurSubject, "$", " ")
                                strCurSubject = Replace(strCurSubject, "@", " ")
                                strCurSubject = Replace(strCurSubject, "`", " ")
                                strCurSubject = Replace(strCurSubject, """", " ")
                                strCurSubject = Replace(strCurSubject, "~", " ")
                                strCurSubject = Replace(strCurSubject, "(", " ")
                                strCurSubject = Replace(strCurSubject, ")", " ")
                                ' Trims the subject so that path plus name is at most 250
                                ' characters. For example, a 200-character path and a 70-character
                                ' name total 270, the excess is 20, and the name is cut to 50. The
                                ' count does not include the separator or the ".eml" extension
                                ' added on save.
                                If Len(strOneDrivePath & strCurSubject) >= 250 Then
                                    Dim SngTooShort As Short
                                    SngTooShort = Len(strOneDrivePath & strCurSubject) - 250
                                    strCurSubject = Mid(strCurSubject, 1, Len(strCurSubject) - SngTooShort)
                                End If
                                ' SaveAs with olRFC822 writes the mail in MIME form as a .eml
                                ' file.
                                oCurmail.SaveAs(strOneDrivePath & "\" & strCurSubject & ".eml", Redemption.rdoSaveAsType.olRFC822)

                                ' Records only the subfolder and file name, relative to the
                                ' OneDrivePath root, so the root can be resolved separately when
                                ' the file is opened.
                                oNewItem.UserProperties.Item("OneDriveAttachment").Value = strOneDrivePathSpecial & strCurSubject & ".eml"
                            Else
                                ' Without a usable file path the whole sent mail is embedded in
                                ' the post as an attachment by value.
                                oAttachments = oNewItem.Attachments
                                oAttachments.Add(oCurmail, , 1)
                            End If
                            ' Err is cleared right before Post so the check below sees only a
                            ' failure of Post itself.
                            Err.Clear()
                            fs.WriteLine("Saving Email: " & oContactItem.FullName & " " & oNewItem.Subject & " - Record: " & intCounter)
                            oNewItem.Post()
                            If Err.Number <> 0 Then
                                fs.WriteLine("Error saving record: " & Err.Description & " - Record: " & intCounter)
                                ' A failed post is logged and skips the flagging and Save below,
                                ' so the mail's billing information stays empty and the filter
                                ' still admits it on any run whose start date is not after its
                                ' receipt date.
                                GoTo Next2
                            End If
                            ' Only an unflagged mail is set to complete; an existing flag is left
                            ' as it is.
                            If oCurmail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                                oCurmail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                            End If
                            oCurmail.FlagRequest = "SO-Sent eMail Auto Filed"
                            ' Setting billing information to a non-empty value is what removes the
                            ' mail from later runs' filter.
                            oCurmail.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                            ' Save is the last step for a filed recipient; its error is logged but
                            ' does not undo the post already created.
                            Err.Clear()
                            oCurmail.Save()
                            If Err.Number <> 0 Then
                                fs.WriteLine("Error updating email: " & Err.Description & " - Record: " & intCounter)
                            End If
                        Else
                            ' No contact matched this address, so nothing is posted and the mail
                            ' stays unmarked for this recipient.
                            fs.WriteLine("Contact NOT Found: " & strCurEMail & " - Record: " & intCounter)
                        End If
                    Else
                        ' Takes the address entry's SMTP address and builds the query with
                        ' buildSearch over Email1Address, Email2Address and Email3Address joined
                        ' by Or.
                        strCurEMail = oCurmail.Recipients.Item(i).AddressEntry.SMTPAddress
                        strEx500Email = oCurmail.Recipients.Item(i).AddressEntry.SMTPAddress
                        strConditionalSearch = buildSearch(strCurEMail, "Email1Address") & " Or " & buildSearch(strCurEMail, "Email2Address") & " Or " & buildSearch(strCurEMail, "Email3Address")

                        ' Both variables are read from the same property, so when non-empty the
                        ' second group repeats the first three conditions.
                        If strEx500Email <> "" Then
                            strConditionalSearch = strConditionalSearch & " Or " & buildSearch(strEx500Email, "Email1Address") & " Or " & buildSearch(strEx500Email, "Email2Address") & " Or " & buildSearch(strEx500Email, "Email3Address")
                        End If

                        oContactItem = oAccountsContactFolder.Items.Find(strConditionalSearch)

                        If TypeName(oContactItem) = "ContactItem" Then
                            fs.WriteLine("Contact Found: " & oContactItem.FullName & " - Record: " & intCounter)
                            blnAccountsStartup = False
                            ' Same reset-then-read pattern as in the SMTP branch, so a failed read
                            ' counts as not set.
                            blnAccountsStartup = oContactItem.UserProperties.Item("Do Not Autofile").Value
                            If blnAccountsStartup = True Then
                                Continue For
                            End If
                            blnAccountsStartup = False
                            blnAccountsStartup = oContactItem.UserProperties.Item("Private Folder").Value
                            ' Private folder handling matches the SMTP branch, but here the chosen
                            ' folder is not compared with the Inbox name.
                            If blnAccountsStartup = True Then
                                oInboxFolder = Nothing
                                oInboxFolder = oApp.Session.GetFolderFromID(oContactItem.UserProperties.Item("PrivateEntryID").Value, oContactItem.UserProperties.Item("PrivateStoreID").Value)
                                If TypeName(oInboxFolder) = "Nothing" Then
                                    oInboxFolder = oAccountsFolder.Folders("Notes")
                                End If
                            End If
                            oNewItem = oInboxFolder.Items.Add("IPM.Post.Note")
                            oNewItem.UserProperties.Item("AccountID").Value = oContactItem.UserProperties.Item("AccountID").Value
                            oNewItem.UserProperties.Item("ContactID").Value = oContactItem.UserProperties.Item("ContactID").Value
                            oNewItem.UserProperties.Item("Account Manager").Value = oContactItem.UserProperties.Item("Account Manager").Value
                            oNewItem.UserProperties.Item("Team").Value = oContactItem.UserProperties.Item("Team").Value
                            oNewItem.UserProperties.Item("Alignment").Value = oContactItem.UserProperties.Item("Alignment").Value
                            oNewItem.UserProperties.Item("Account Name").Value = oContactItem.CompanyName
                            oNewItem.UserProperties.Item("Contact Name").Value = oContactItem.FullName
                            oNewItem.UserProperties.Item("Type").Value = "Email (Sent)(STARTUP)"
                            oNewItem.UserProperties.Item("NoteID").Value = oCurmail.EntryID
                            oNewItem.Subject = oCurmail.Subject
                            oNewItem.HTMLBody = oCurmail.htmlBody
                            oNewItem.UserProperties.Item("Activity Date").Value = oCurmail.SentOn
                            oNewItem.UserProperties.Item("Original Sender").Value = oCurmail.SenderName
                            oNewItem.UserProperties.Item("Original Sent Time").Value = oCurmail.SentOn

                            ' Re-reads OneDrivePath for this contact in the same way as the SMTP
                            ' branch.
                            Dim objRegSubKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")


                            Dim strOneDrivePath As String = ""

                            strOneDrivePath = objRegSubKey.GetValue("OneDrivePath", "")
                            objRegSubKey.Close()
                            ' Same folder-name cleaning as the SMTP branch, producing "\name\"
                            ' from the account or contact name.
                            If strOneDrivePath <> "" Then

                                strOneDrivePathSpecial = Trim(oNewItem.UserProperties.Item("Account Name").Value)
                                If strOneDrivePathSpecial = "" Then
                                    strOneDrivePathSpecial = Trim(oNewItem.UserProperties.Item("Contact Name").Value)
                                End If
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "'", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ":", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "\", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "/", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "'", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ",", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "  ", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "?", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "&", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "*", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, vbCrLf, " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, vbTab, " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "#", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "!", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "+", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "|", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "=", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "$", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "@", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ">", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "<", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "`", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, """", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "%", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "~", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ".", " ")
                                strOneDrivePathSpecial = Trim(strOneDrivePathSpecial)
                                strOneDrivePathSpecial = "\" & strOneDrivePathSpecial & "\"

                            End If


                            If strOneDrivePath <> "" Then
                                strOneDrivePath = strOneDrivePath & strOneDrivePathSpecial
                            End If
                            If Not Directory.Exists(strOneDrivePath) Then
                                Directory.CreateDirectory(strOneDrivePath)
                            End If

                            ' Same 49990-file cut-over to attaching the mail.
                            dblFileCount = System.IO.Directory.GetFiles(strOneDrivePath, "*.eml").Count
                            If dblFileCount > 49990 Then
                                strOneDrivePath = ""
                            End If

                            If strOneDrivePath <> "" Then
                                Dim strCurSubject As String
                                ' Same naming pattern as the SMTP branch, but the time part comes
                                ' from SentOn rather than ReceivedTime.
                                strCurSubject = Trim(oNewItem.UserProperties.Item("Account Name").Value) & "-Sent-" & oNewItem.UserProperties.Item("Contact Name").Value & "-" & oCurmail.Subject & "-" & oCurmail.SentOn
                                strCurSubject = Replace(strCurSubject, ":", " ")
                                strCurSubject = Replace(strCurSubject, "\", " ")
                                strCurSubject = Replace(strCurSubject, "/", " ")
                                strCurSubject = Replace(strCurSubject, "'", " ")
                                strCurSubject = Replace(strCurSubject, ",", " ")
                                strCurSubject = Replace(strCurSubject, ".", " ")
                                strCurSubject = Replace(strCurSubject, "  ", " ")
                                strCurSubject = Replace(strCurSubject, "?", " ")
                                strCurSubject = Replace(strCurSubject, "&", " ")
                                strCurSubject = Replace(strCurSubject, "*", " ")
                                strCurSubject = Replace(strCurSubject, vbCrLf, " ")
                                strCurSubject = Replace(strCurSubject, vbTab, " ")
                                strCurSubject = Replace(strCurSubject, "#", " ")
                                strCurSubject = Replace(strCurSubject, "!", " ")
                                strCurSubject = Replace(strCurSubject, "+", " ")
                                strCurSubject = Replace(strCurSubject, "|", " ")
                                strCurSubject = Replace(strCurSubject, "=", " ")
                                strCurSubject = Replace(strCurSubject, "$", " ")
                                strCurSubject = Replace(strCurSubject, "@", " ")
                                strCurSubject = Replace(strCurSubject, "`", " ")
                                strCurSubject = Replace(strCurSubject, """", " ")
                                strCurSubject = Replace(strCurSubject, "~", " ")
                                strCurSubject = Replace(strCurSubject, "(", " ")
                                strCurSubject = Replace(strCurSubject, ")", " ")
                                ' Same 250-character trim of the name; see the worked numbers in
                                ' the SMTP branch.
                                If Len(strOneDrivePath & strCurSubject) >= 250 Then
                                    Dim SngTooShort As Short
                                    SngTooShort = Len(strOneDrivePath & strCurSubject) - 250
                                    strCurSubject = Mid(strCurSubject, 1, Len(strCurSubject) - SngTooShort)
                                End If
                                oCurmail.SaveAs(strOneDrivePath & "\" & strCurSubject & ".eml", Redemption.rdoSaveAsType.olRFC822)

                                oNewItem.UserProperties.Item("OneDriveAttachment").Value = strOneDrivePathSpecial & strCurSubject & ".eml"
                            Else
                                oAttachments = oNewItem.Attachments
                                oAttachments.Add(oCurmail, , 1)
                            End If
                            ' Clears Err so only a failure of this Post is tested below.
                            Err.Clear()
                            fs.WriteLine("Saving Email: " & oContactItem.FullName & " " & oNewItem.Subject & " - Record: " & intCounter)
                            oNewItem.Post()
                            If Err.Number <> 0 Then
                                fs.WriteLine("Error saving record: " & Err.Description & " - Record: " & intCounter)
                                GoTo Next2
                            End If
                            If oCurmail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                                oCurmail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                            End If
                            oCurmail.FlagRequest = "SO-Sent eMail Auto Filed"
                            oCurmail.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                            ' Saves the flag and billing changes that mark the mail as filed for
                            ' later runs.
                            oCurmail.Save()
                            oCurRecip = Nothing
                        Else
                            fs.WriteLine("Contact NOT Found: " & strCurEMail & " - Record: " & intCounter)
                        End If
                    End If
                Else
                    ' Any value other than "1", including a missing value, skips every non-SMTP
                    ' recipient.
                    If strSaveExchangeEmail <> "1" Then
                        Continue For
                    End If
                    ' Only Exchange entries are resolved; other non-SMTP entry types fall through
                    ' with nothing done.
                    If oCurmail.Recipients.Item(i).AddressEntry.Type = "EX" Then
                        ' Resolves the Exchange entry to its SMTP address; an entry without one is
                        ' skipped.
                        strCurEMail = oCurmail.Recipients.Item(i).AddressEntry.SMTPAddress
                        strEx500Email = oCurmail.Recipients.Item(i).AddressEntry.SMTPAddress
                        If strCurEMail = "" Then
                            Continue For
                        End If
                        strCurEMail = oCurmail.Recipients.Item(i).AddressEntry.SMTPAddress
                        strEx500Email = oCurmail.Recipients.Item(i).AddressEntry.SMTPAddress
                        ' Builds the same buildSearch query over the three email fields as the
                        ' branch above; the second group again repeats the first.
                        strConditionalSearch = buildSearch(strCurEMail, "Email1Address") & " Or " & buildSearch(strCurEMail, "Email2Address") & " Or " & buildSearch(strCurEMail, "Email3Address")

                        If strEx500Email <> "" Then
                            strConditionalSearch = strConditionalSearch & " Or " & buildSearch(strEx500Email, "Email1Address") & " Or " & buildSearch(strEx500Email, "Email2Address") & " Or " & buildSearch(strEx500Email, "Email3Address")
                        End If

                        oContactItem = oAccountsContactFolder.Items.Find(strConditionalSearch)

                        If TypeName(oContactItem) = "ContactItem" Then
                            fs.WriteLine("Contact Found: " & oContactItem.FullName & " - Record: " & intCounter)
                            ' This branch creates the post directly in the folder reset at the
                            ' start of the recipient loop; it reads neither "Do Not Autofile" nor
                            ' the private-folder properties.
                            oNewItem = oInboxFolder.Items.Add("IPM.Post.Note")
                            oNewItem.UserProperties.Item("AccountID").Value = oContactItem.UserProperties.Item("AccountID").Value
                            oNewItem.UserProperties.Item("ContactID").Value = oContactItem.UserProperties.Item("ContactID").Value
                            oNewItem.UserProperties.Item("Account Manager").Value = oContactItem.UserProperties.Item("Account Manager").Value
                            oNewItem.UserProperties.Item("Team").Value = oContactItem.UserProperties.Item("Team").Value
                            oNewItem.UserProperties.Item("Alignment").Value = oContactItem.UserProperties.Item("Alignment").Value
                            oNewItem.UserProperties.Item("Account Name").Value = oContactItem.CompanyName
                            oNewItem.UserProperties.Item("Contact Name").Value = oContactItem.FullName
                            oNewItem.UserProperties.Item("Type").Value = "Email (Sent)(STARTUP)"
                            oNewItem.UserProperties.Item("NoteID").Value = oCurmail.EntryID
                            oNewItem.Subject = oCurmail.Subject
                            oNewItem.HTMLBody = oCurmail.htmlBody
                            oNewItem.UserProperties.Item("Activity Date").Value = oCurmail.SentOn
                            oNewItem.UserProperties.Item("Original Sender").Value = oCurmail.SenderName
                            oNewItem.UserProperties.Item("Original Sent Time").Value = oCurmail.SentOn

                            Dim objRegSubKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")


                            Dim strOneDrivePath As String = ""

                            strOneDrivePath = objRegSubKey.GetValue("OneDrivePath", "")
                            objRegSubKey.Close()
                            If strOneDrivePath <> "" Then

                                strOneDrivePathSpecial = Trim(oNewItem.UserProperties.Item("Account Name").Value)
                                If strOneDrivePathSpecial = "" Then
                                    strOneDrivePathSpecial = Trim(oNewItem.UserProperties.Item("Contact Name").Value)
                                End If
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "'", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ":", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "\", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "/", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "'", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ",", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "  ", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "?", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "&", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "*", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, vbCrLf, " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, vbTab, " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "#", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "!", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "+", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "|", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "=", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "$", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "@", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ">", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "<", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "`", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, """", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "%", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, "~", " ")
                                strOneDrivePathSpecial = Replace(strOneDrivePathSpecial, ".", " ")
                                strOneDrivePathSpecial = Trim(strOneDrivePathSpecial)
                                strOneDrivePathSpecial = "\" & strOneDrivePathSpecial & "\"

                            End If


                            If strOneDrivePath <> "" Then
                                strOneDrivePath = strOneDrivePath & strOneDrivePathSpecial
                            End If
                            If Not Directory.Exists(strOneDrivePath) Then
                                Directory.CreateDirectory(strOneDrivePath)
                            End If

                            dblFileCount = System.IO.Directory.GetFiles(strOneDrivePath, "*.eml").Count
                            If dblFileCount > 49990 Then
                                strOneDrivePath = ""
                            End If

                            If strOneDrivePath <> "" Then
                                Dim strCurSubject As String
                                ' The file name here has no "-Sent-" tag and uses SentOn for its
                                ' time part.
                                strCurSubject = Trim(oNewItem.UserProperties.Item("Account Name").Value) & "-" & oNewItem.UserProperties.Item("Contact Name").Value & "-" & oCurmail.Subject & "-" & oCurmail.SentOn
                                strCurSubject = Replace(strCurSubject, ":", " ")
                                ' The colon replacement runs twice; the second pass finds nothing
                                ' left to replace.
                                strCurSubject = Replace(strCurSubject, ":", " ")
                                strCurSubject = Replace(strCurSubject, "\", " ")
                                strCurSubject = Replace(strCurSubject, "/", " ")
                                strCurSubject = Replace(strCurSubject, "'", " ")
                                strCurSubject = Replace(strCurSubject, ",", " ")
                                strCurSubject = Replace(strCurSubject, ".", " ")
                                strCurSubject = Replace(strCurSubject, "  ", " ")
                                strCurSubject = Replace(strCurSubject, "?", " ")
                                strCurSubject = Replace(strCurSubject, "&", " ")
                                strCurSubject = Replace(strCurSubject, "*", " ")
                                strCurSubject = Replace(strCurSubject, vbCrLf, " ")
                                strCurSubject = Replace(strCurSubject, vbTab, " ")
                                strCurSubject = Replace(strCurSubject, "#", " ")
                                strCurSubject = Replace(strCurSubject, "!", " ")
                                strCurSubject = Replace(strCurSubject, "+", " ")
                                strCurSubject = Replace(strCurSubject, "|", " ")
                                strCurSubject = Replace(strCurSubject, "=", " ")
                                strCurSubject = Replace(strCurSubject, "$", " ")
                                strCurSubject = Replace(strCurSubject, "@", " ")
                                strCurSubject = Replace(strCurSubject, "`", " ")
                                strCurSubject = Replace(strCurSubject, """", " ")
                                strCurSubject = Replace(strCurSubject, "~", " ")
                                strCurSubject = Replace(strCurSubject, "(", " ")
                                strCurSubject = Replace(strCurSubject, ")", " ")
                                If Len(strOneDrivePath & strCurSubject) >= 250 Then
                                    Dim SngTooShort As Short
                                    SngTooShort = Len(strOneDrivePath & strCurSubject) - 250
                                    strCurSubject = Mid(strCurSubject, 1, Len(strCurSubject) - SngTooShort)
                                End If
                                ' The working path already ends with "\" from the subfolder wrap,
                                ' so the name is appended without another separator.
                                oCurmail.SaveAs(strOneDrivePath & strCurSubject & ".eml", Redemption.rdoSaveAsType.olRFC822)

                                oNewItem.UserProperties.Item("OneDriveAttachment").Value = strOneDrivePathSpecial & strCurSubject & ".eml"
                            Else
                                oAttachments = oNewItem.Attachments
                                oAttachments.Add(oCurmail, , 1)
                            End If
                            ' Clears Err so only a failure of this Post reaches the check below.
                            Err.Clear()
                            fs.WriteLine("Saving Email: " & oContactItem.FullName & " " & oNewItem.Subject & " - Record: " & intCounter)
                            oNewItem.Post()
                            If Err.Number <> 0 Then
                                fs.WriteLine("Error saving record: " & Err.Description & " - Record: " & intCounter)
                                GoTo Next2
                            End If
                            If oCurmail.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then
                                oCurmail.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                            End If
                            oCurmail.FlagRequest = "SO-Sent eMail Auto Filed"
                            oCurmail.BillingInformation = "SO Auto Filed (SENT STARTUP)"
                            oCurmail.Save()
                            oCurRecip = Nothing
                        Else
                            fs.WriteLine("Contact NOT Found: " & strCurEMail & " - Record: " & intCounter)
                        End If
                    End If
                End If

                ' Releases the per-recipient references; a failed Post jumps past these lines to
                ' Next2, and the same references are released again at Next1 after the recipient
                ' loop.
                oContactItem = Nothing
                oAttachments = Nothing
                oNewItem = Nothing
' Target of the failed-Post jump: it continues with the next recipient of the same message.
Next2:
            Next
' Target for skipped messages and the normal end of a message's recipients; it releases the
' message's references.
Next1:
            oContactItem = Nothing
            oAttachments = Nothing
            oNewItem = Nothing
            oCurmail = Nothing
            ' Lets the application process pending window messages once per sent item, so the
            ' interface keeps responding during long runs.
            System.Windows.Forms.Application.DoEvents()
            intCnt = intCnt + 1
        Next intCounter

        ' Logs the end time and the size of the restricted collection as it stands when the loop
        ' ends.
        fs.WriteLine("Ending Process FileSentItems: " & Now & " - Records: " & oSentItem.Count)

        oFolder = Nothing
        oItem = Nothing
        oSentItem = Nothing
        oOLSentItem = Nothing
        oNameSpace.Logoff()
        oNameSpace = Nothing
        oAttachments = Nothing
        oInboxFolder = Nothing
        oNewItem = Nothing
        oContactItem = Nothing
        oPostItem = Nothing
        oAccountsContactFolder = Nothing
        oAccountsFolder = Nothing
        ' The log is closed before the run date is stored.
        fs.Close()

        ' Stores the current date-time; the next run keeps only its date part, so it starts from
        ' the beginning of this day.
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileSentRunDate", Now)

        ' Drops the remaining references to Outlook and Redemption objects so the COM objects can
        ' be released.
        oItems = Nothing
        oSentMailItem = Nothing
        oCurItem = Nothing
        oCurmail = Nothing
        oMailItem = Nothing
        oNewItem = Nothing
        oContactItem = Nothing
        oPostItem = Nothing
        oAccountsContactFolder = Nothing
        oAccountsFolder = Nothing
        oInspector = Nothing
        oCurRecip = Nothing
        oExplorer = Nothing
        oRecips = Nothing
        oFolder = Nothing
        oItem = Nothing
        oSentItem = Nothing
        oOLSentItem = Nothing
        oRDOSession = Nothing
        oFindContactItem = Nothing
        oAttachments = Nothing
        oInboxFolder = Nothing
    End Sub

End Module
