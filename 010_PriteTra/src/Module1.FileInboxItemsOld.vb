' Files read Inbox mail as post notes under an "Account Profiles" folder, by matching each sender
' to a contact in its "Account Contacts" subfolder. A DASL restriction picks read messages
' received since the day of the last run that have no billing information yet. Each one is matched
' by SMTP address or, when enabled in the registry, by Exchange name and address. A match produces
' a note carrying the contact's account fields, with the message either saved as an .eml file in a
' per-account folder or attached to the note; the message is then flagged and given billing text
' so later runs skip it. Progress goes to a log file, and the run date is written back to the
' registry at the end.
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Diagnostics.Process
Imports System.Runtime.InteropServices

Partial Module Module1

    ''' <summary>
    ''' Settings come from the SalesOutlook key under HKEY_CURRENT_USER. UserName goes into saved
    ''' file names, FileInboxRunDate starts the search window, and SaveExchangeEmail enables the
    ''' non-SMTP branch. OneDrivePath, reread for each match, is the root for saved .eml files. Both
    ''' branches of the loop do the same filing steps and differ mainly in how the contact query is
    ''' built, in the saved file name and in the Inbox-name check.
    ''' </summary>
    Sub FileInboxItems6202023()
        ' This SUB reads the Inbox and then Files all EMAIL matches by SENDER.
        Dim SaveExchangeEmail As String, myPath As Outlook.MAPIFolder, MyOutlook As Object, MyNameSpace As Outlook.NameSpace
        Dim MyInbox As Outlook.MAPIFolder, SubFolder As Outlook.MAPIFolder, myMailItem As Outlook.MailItem, myContactItem As Outlook.ContactItem, myContact As Outlook.ContactItem
        Dim NoteItem As Outlook.PostItem, xSO As Outlook.Inspector, myExplorer As Outlook.Explorer
        Dim objMsg As Object, myNoteItem As Outlook.PostItem
        Dim myAttachments As Object, SaveName As String
        Dim olMsg As Object
        Dim olItem As Outlook.Items, aFolder As Outlook.MAPIFolder, dValue As Boolean, ActivityDate As String
        Dim Sender As Object, FullName As String, SenderAddress As String, EmailAddress As String
        ' AccountPath lives for the whole run but is only reassigned when a OneDrivePath is set,
        ' so it is rebuilt before each use.
        Dim AccountPath As String = ""
        ' Holds a file count, compared against the per-folder limit below.
        Dim dFolderSize As Double = 0

        ' Registry.GetValue returns the "" default when the value is missing and Nothing when the
        ' key itself is missing.
        Dim UserName As String = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "UserName", "")

        ' From here on, every failing statement is skipped and execution continues. The code
        ' therefore detects failures itself: it tests TypeName for "Nothing", presets values
        ' before risky reads, and clears then checks Err.Number around saves.
        On Error Resume Next

        ' Outlook is reached late-bound through the Object variable, and the namespace stays
        ' logged on until the end of the run or an early exit.
        MyOutlook = CreateObject("Outlook.Application")
        MyNameSpace = MyOutlook.GetNamespace("MAPI")
        MyNameSpace.Logon()

        ActivityDate = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", "")
        ' Keeps the text before the first space, which is the date part of the Now() value stored
        ' at the end of the previous run; "D T" becomes "D". With no space, InStr gives 0, the Mid
        ' call fails and the error is skipped, so ActivityDate keeps its whole value.
        ActivityDate = Mid(ActivityDate, 1, InStr(ActivityDate, " ") - 1)

        ' Only the exact string "1" turns on the branch for senders whose address type isn't SMTP.
        SaveExchangeEmail = Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "SaveExchangeEmail", "")
        MyInbox = MyNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)

        ' Property names are wrapped in double quotes as DASL syntax requires. This first
        ' condition takes only items whose billing information is null or empty. Because a filed
        ' message gets billing text near the end of the loop, items filed in an earlier run drop
        ' out here.
        Dim Filter As String = "@SQL=(" & Chr(34) & "urn:schemas:contacts:billinginformation" & Chr(34) & " IS NULL OR " & Chr(34) & "urn:schemas:contacts:billinginformation" & Chr(34) & " = '')"
        ' Midnight of ActivityDate is the lower bound. A rerun on the same day therefore rescans
        ' that whole day and relies on the billing-information condition to skip items already
        ' filed.
        Filter = Filter & " AND " & Chr(34) & "urn:schemas:httpmail:datereceived" & Chr(34) & " >= '" & ActivityDate & " 12:00 AM'"
        ' The third condition compares the property named in the filter with IPM.Note; the loop
        ' repeats the class test on each item.
        Filter = Filter & " AND " & Chr(34) & "http://schemas.microsoft.com/mapi/proptag/0x001a001e" & Chr(34) & " = 'IPM.Note'"
        ' we need to ensure we get read Inbox Items
        Filter = Filter & " AND " & Chr(34) & "urn:schemas:httpmail:read" & Chr(34) & " = 1"
        ' Restrict returns the matching subset of the Inbox; its Count is what the log lines
        ' report and where the loop starts.
        olItem = MyInbox.Items.Restrict(Filter)

        Dim LogFile As String

        ' The log is placed in the folder returned by GetSpecialFolderLocation.
        LogFile = GetSpecialFolderLocation()
        LogFile = LogFile & "\" & "FileInboxItems.log"
        ' Deleting the old log first means each run starts a new one; if the file is missing, the
        ' failing Kill is skipped.
        Microsoft.VisualBasic.FileSystem.Kill(LogFile)
        Dim LogWriter As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(LogFile, False)

        LogWriter.WriteLine("Starting Process FileInboxItems: " & Now() & " - Records: " & olItem.Count)
        LogWriter.WriteLine("Date: " & ActivityDate & " - Items to Search: " & olItem.Count)

        ' All target folders hang off the "Account Profiles" folder located with the IDs from
        ' GetFolderId and GetStoreID. "Account Contacts" is where sender lookups run.
        aFolder = MyOutlook.session.GetFolderFromID(GetFolderId("Account Profiles"), GetStoreID())
        SubFolder = aFolder.Folders("Account Contacts")
        ' Notes are posted to "Email" when it exists and to "Notes" otherwise. A failed Folders
        ' lookup is skipped and leaves myPath Nothing, which the TypeName checks catch.
        myPath = aFolder.Folders("Email")
        If TypeName(myPath) = "Nothing" Then
            myPath = aFolder.Folders("Notes")
        End If
        ' Leaving here, or at the next check, ends the run before FileInboxRunDate is written, so
        ' the next run keeps the same start date.
        If TypeName(myPath) = "Nothing" Then
            LogWriter.Close()
            MyNameSpace.Logoff()
            Exit Sub
        End If
        ' The chosen folder must define user properties, since every note copies values into named
        ' fields such as AccountID and Type.
        If myPath.UserDefinedProperties.Count = 0 Then
            LogWriter.Close()
            MyNameSpace.Logoff()
            Exit Sub
        End If
        ' myDefaultPath keeps the folder chosen above, so each item can start from it again after
        ' a private folder replaced myPath for the previous item.
        Dim myDefaultPath As Outlook.MAPIFolder = myPath

        Dim i As Long, x As Long, UDP As Object, CF As Object

        x = olItem.Count
        ' Indexes run from the count down to 1. If saving an item takes it out of the restricted
        ' collection, only positions already visited shift.
        For i = x To 1 Step -1
            myPath = myDefaultPath
            If olItem.Item(i).MessageClass <> "IPM.Note" Then
                GoTo NextItemToCheck
            End If

            ' The SalesOutlookOMG.SafeMailItem object wraps the Inbox item; its Fields, Sender and
            ' SaveAs members supply the sender data and the .eml export used below.
            objMsg = CreateObject("SalesOutlookOMG.SafeMailItem")
            objMsg.Item = olItem.Item(i)

            ' Senders with an SMTP address type are matched by that address; any other address
            ' type goes to the Else branch.
            If UCase(objMsg.Fields(SCA_PR_SENDER_ADDRTYPE)) = "SMTP" Then
                ' if the Sender is contacts and not a Customer or Prospect then the library returns the SMTP address being removed
                ' however if the SMTP email is used, then we can get an addressential match.
                ' IE: friends and family use Gmail but are entered in Contacts and not in Verticals.
                EmailAddress = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & Replace(CStr(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & Replace(CStr(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & Replace(CStr(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "'", "''") & "%'"
                ' Find returns the first match or Nothing. The TypeName test also sends a match
                ' that isn't a ContactItem to the not-found log.
                myContactItem = SubFolder.Items.Find(EmailAddress)
                If TypeName(myContactItem) = "ContactItem" Then
                    LogWriter.WriteLine("Contact Found: " & myContactItem.FullName & " - Record: " & i)
                    ' Presetting False means that a contact without this property, whose read
                    ' fails and is skipped, is filed as usual.
                    dValue = False
                    dValue = myContactItem.UserProperties("Do Not Autofile").Value
                    If dValue = True Then
                        LogWriter.WriteLine("Skipping Do Not Autofile : ")
                        GoTo NextItemToCheck
                    End If
                    dValue = False
                    dValue = myContactItem.UserProperties("Private Folder").Value
                    If dValue = True Then
                        ' The private folder chosen here is used for this item only; myPath is
                        ' reset per item. If the IDs do not resolve, the Notes folder is used.
                        myPath = Nothing
                        myPath = MyNameSpace.GetFolderFromID(myContactItem.UserProperties("PrivateEntryID").Value, myContactItem.UserProperties("PrivateStoreID").Value)
                        If TypeName(myPath) = "Nothing" Then
                            myPath = aFolder.Folders("Notes")
                        End If
                    End If
                    ' A folder with the same name as the default Inbox is not used as a target;
                    ' the note goes to Notes instead. Only names are compared, so any folder with
                    ' that name is redirected.
                    If myPath.Name = MyNameSpace.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
                        myPath = aFolder.Folders("Notes")
                    End If

                    ' The note is created in the chosen folder but not stored until Post runs
                    ' further down; any jump to the next item before that leaves it unposted.
                    NoteItem = myPath.Items.Add("IPM.Post.Note")
                    ' The contact's account fields are copied so the note can be found by account
                    ' and contact.
                    NoteItem.UserProperties("AccountID").Value = myContactItem.UserProperties("AccountID").Value
                    NoteItem.UserProperties("ContactID").Value = myContactItem.UserProperties("ContactID").Value
                    NoteItem.UserProperties("Account Manager").Value = myContactItem.UserProperties("Account Manager").Value
                    NoteItem.UserProperties("Team").Value = myContactItem.UserProperties("Team").Value
                    NoteItem.UserProperties("Alignment").Value = myContactItem.UserProperties("Alignment").Value

                    NoteItem.UserProperties("Account Name").Value = myContactItem.CompanyName
                    NoteItem.UserProperties("Contact Name").Value = myContactItem.FullName
                    NoteItem.UserProperties("Type").Value = "Email (Received)" & "(STARTUP)"
                    ' NoteID keeps the message's EntryID as a link back to the original.
                    NoteItem.UserProperties("NoteID").Value = objMsg.EntryID
                    NoteItem.Subject = objMsg.Subject
                    ' Two blank lines are placed before the message body.
                    NoteItem.Body = vbCrLf & vbCrLf & objMsg.Body
                    NoteItem.UserProperties("Activity Date").Value = objMsg.SentOn
                    NoteItem.UserProperties("Original Sender").Value = objMsg.SenderName
                    NoteItem.UserProperties("Original Sent Time").Value = objMsg.SentOn

                    ' this keeps email to 50,000 files at most
                    Dim objSubKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\" + "Microsoft\\" + "Office\\" + "9.0" + "\\Outlook\\Options\\" + "SalesOutlook" + "")
                    Dim myOneDrivePath As String = ""
                    myOneDrivePath = objSubKey.GetValue("OneDrivePath", "")
                    objSubKey.Close()

                    If myOneDrivePath <> "" Then
                        ' need to determine account for external storage
                        AccountPath = Trim(NoteItem.UserProperties("Account Name").Value)
                        If AccountPath = "" Then
                            AccountPath = Trim(NoteItem.UserProperties("Contact Name").Value)
                        End If
                        AccountPath = Replace(AccountPath, "'", " ", 1)
                        AccountPath = Replace(AccountPath, ":", " ", 1)
                        AccountPath = Replace(AccountPath, "\", " ", 1)
                        AccountPath = Replace(AccountPath, "/", " ", 1)
                        AccountPath = Replace(AccountPath, "'", " ", 1)
                        AccountPath = Replace(AccountPath, ",", " ", 1)
                        AccountPath = Replace(AccountPath, "  ", " ", 1)
                        AccountPath = Replace(AccountPath, "?", " ", 1)
                        AccountPath = Replace(AccountPath, "&", " ", 1)
                        AccountPath = Replace(AccountPath, "*", " ", 1)
                        AccountPath = Replace(AccountPath, vbCrLf, " ", 1)
                        AccountPath = Replace(AccountPath, vbTab, " ", 1)
                        AccountPath = Replace(AccountPath, "#", " ", 1)
                        AccountPath = Replace(AccountPath, "!", " ", 1)
                        AccountPath = Replace(AccountPath, "+", " ", 1)
                        AccountPath = Replace(AccountPath, "|", " ", 1)
                        AccountPath = Replace(AccountPath, "=", " ", 1)
                        AccountPath = Replace(AccountPath, "$", " ", 1)
                        AccountPath = Replace(AccountPath, "@", " ", 1)
                        AccountPath = Replace(AccountPath, ">", " ", 1)
                        AccountPath = Replace(AccountPath, "<", " ", 1)
                        AccountPath = Replace(AccountPath, "`", " ", 1)
                        AccountPath = Replace(AccountPath, Chr(34), " ", 1)
                        AccountPath = Replace(AccountPath, "%", " ", 1)
                        AccountPath = Replace(AccountPath, "~", " ", 1)
                        AccountPath = Replace(AccountPath, ".", " ", 1)
                        AccountPath = Trim(AccountPath)
                        AccountPath = "\" + AccountPath + "\"
                    End If
                    If myOneDrivePath <> "" Then
                        ' The leading and trailing backslashes of AccountPath let the root and the
                        ' file name be joined without extra separators: root + "\A B Inc\" + file
                        ' name.
                        myOneDrivePath = myOneDrivePath + AccountPath
                    End If

                    ' With no OneDrivePath these calls fail on the empty path and are skipped.
                    ' myOneDrivePath stays "" and the message goes to the attachment branch.
                    If Not System.IO.Directory.Exists(myOneDrivePath) Then System.IO.Directory.CreateDirectory(myOneDrivePath)
                    ' The count covers .eml files in this account's folder only. At 49,991 or more
                    ' the path is cleared, so the message is attached to the note instead of being
                    ' written out.
                    dFolderSize = System.IO.Directory.GetFiles(myOneDrivePath, "*.eml").Count
                    If dFolderSize > 49990 Then
                        myOneDrivePath = ""
                    End If

                    If myOneDrivePath = "" Then
                        ' With no usable folder, the whole message travels inside the note as an
                        ' attachment.
                        myAttachments = NoteItem.Attachments
                        myAttachments.Add(objMsg, , 1)
                    Else
                        ' The name joins account, "-Received-", contact, subject, user name and
                        ' sent time. The same kind of character replacements as for the folder
                        ' name follow, adding parentheses. Dots are replaced so the only extension
                        ' is the .eml added at save time.
                        SaveName = Trim(NoteItem.UserProperties("Account Name").Value) & "-Received-" & NoteItem.UserProperties("Contact Name").Value & "-" & objMsg.Subject & "-" & UserName & "-" & objMsg.senton
                        SaveName = Replace(SaveName, ":", " ", 1)
                        SaveName = Replace(SaveName, "\", " ", 1)
                        SaveName = Replace(SaveName, "/", " ", 1)
                        SaveName = Replace(SaveName, "'", " ", 1)
                        SaveName = Replace(SaveName, ",", " ", 1)
                        SaveName = Replace(SaveName, ".", " ", 1)
                        SaveName = Replace(SaveName, "  ", " ", 1)
                        SaveName = Replace(SaveName, "?", " ", 1)
                        SaveName = Replace(SaveName, "&", " ", 1)
                        SaveName = Replace(SaveName, "*", " ", 1)
                        SaveName = Replace(SaveName, vbCrLf, " ", 1)
                        SaveName = Replace(SaveName, vbTab, " ", 1)
                        SaveName = Replace(SaveName, "#", " ", 1)
                        SaveName = Replace(SaveName, "!", " ", 1)
                        SaveName = Replace(SaveName, "+", " ", 1)
                        SaveName = Replace(SaveName, "|", " ", 1)
                        SaveName = Replace(SaveName, "=", " ", 1)
                        SaveName = Replace(SaveName, "$", " ", 1)
                        SaveName = Replace(SaveName, "@", " ", 1)
                        SaveName = Replace(SaveName, "`", " ", 1)
                        SaveName = Replace(SaveName, Chr(34), " ", 1)
                        SaveName = Replace(SaveName, "~", " ", 1)
                        SaveName = Replace(SaveName, "(", " ", 1)
                        SaveName = Replace(SaveName, ")", " ", 1)
                        SaveName = Replace(SaveName, "%", " ", 1)
                        SaveName = Replace(SaveName, ">", " ", 1)
                        SaveName = Replace(SaveName, "<", " ", 1)
                        ' Cuts the name so that folder plus name is at most 250 characters.
                        ' Example: a 180-character folder and a 100-character name total 280, so
                        ' myLen is 30 and the name keeps its first 70 characters, giving 250.
                        ' Appending ".eml" then brings the full path to 254.
                        If Len(myOneDrivePath & SaveName) >= 250 Then
                            Dim myLen As Int16
                            myLen = Len(myOneDrivePath & SaveName) - 250
                            SaveName = Mid(SaveName, 1, Len(SaveName) - myLen)
                        End If
                        ' Err is cleared so only a SaveAs failure is seen. On failure the note is
                        ' never posted and the message keeps empty billing information, so a later
                        ' run whose window still covers it picks it up again.
                        Err.Clear()
                        objMsg.SaveAs(myOneDrivePath + SaveName + ".eml", Redemption.rdoSaveAsType.olRFC822)
                        If Err.Number <> 0 Then
                            LogWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & i)
                            GoTo NextItemToCheck
                        End If
                        ' this creates the string for the url, onedrive and sharepoint are either / or \\ we need to cover all bases in command utility
                        NoteItem.UserProperties("OneDriveAttachment").Value = AccountPath + SaveName + ".eml"
                    End If
                    LogWriter.WriteLine("Saving Email: " & myContactItem.FullName & " " & NoteItem.Subject & " - Record: " & i)
                    Err.Clear()
                    ' When Post fails, the message is not marked and stays selectable by later
                    ' runs; an .eml already written by SaveAs stays in place.
                    NoteItem.Post()
                    If Err.Number <> 0 Then
                        LogWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & i)
                        GoTo NextItemToCheck
                    End If

                    ' An existing flag is kept; only unflagged messages are marked complete. The
                    ' billing text set next is what the Restrict filter tests, and once saved it
                    ' keeps this message out of later runs.
                    If objMsg.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then objMsg.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    objMsg.FlagRequest = "SO-Received" & " eMail Auto Filed"
                    objMsg.BillingInformation = "SO" & " Auto Filed " & "(STARTUP)"
                    Err.Clear()

                    LogWriter.WriteLine("About to save: " & NoteItem.Subject & " - Record: " & i)
                    ' Save persists the flag and billing changes on the Inbox message. If it
                    ' fails, the note already exists but the message still has empty billing
                    ' information, so a later run covering its date selects it again.
                    objMsg.Save()
                    If Err.Number <> 0 Then
                        LogWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & i)
                    End If
                Else
                    LogWriter.WriteLine("Contact NOT Found: " & objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS) & " - Record: " & i)
                End If
            Else
                ' Unless SaveExchangeEmail is "1", non-SMTP senders are skipped without a log
                ' line.
                If SaveExchangeEmail <> "1" Then GoTo NextItemToCheck
                Sender = objMsg.Sender
                ' The display name comes from a property of the sender object read by tag. The
                ' query built from it by buildSearch is checked against all three email address
                ' fields.
                FullName = Trim(Sender.Fields(&H39FE001E))
                SenderAddress = Trim(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS))
                EmailAddress = buildSearch(FullName, "Email1Address") & " Or " & buildSearch(FullName, "Email2Address") & " Or " & buildSearch(FullName, "Email3Address")
                ' The sender address adds three more alternatives only when it isn't blank.
                If SenderAddress <> "" Then
                    EmailAddress = EmailAddress & " Or " & buildSearch(Trim(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email1Address") & " Or " & buildSearch(Trim(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email2Address") & " Or " & buildSearch(Trim(objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS)), "Email3Address")
                End If
                ' As in the SMTP branch, Find takes the first contact matching any alternative.
                myContactItem = SubFolder.Items.Find(EmailAddress)
                If TypeName(myContactItem) = "ContactItem" Then
                    LogWriter.WriteLine("Contact Found: " & myContactItem.FullName & " - Record: " & i)
                    dValue = False
                    dValue = myContactItem.UserProperties("Do Not Autofile").Value
                    ' Unlike the SMTP branch, a Do Not Autofile skip is not logged here.
                    If dValue = True Then GoTo NextItemToCheck
                    dValue = False
                    dValue = myContactItem.UserProperties("Private Folder").Value
                    If dValue = True Then
                        myPath = Nothing
                        myPath = MyNameSpace.GetFolderFromID(myContactItem.UserProperties("PrivateEntryID").Value, myContactItem.UserProperties("PrivateStoreID").Value)
                        If TypeName(myPath) = "Nothing" Then
                            myPath = aFolder.Folders("Notes")
                        End If
                    End If

                    ' This branch has no Inbox-name check, so a private folder is used whatever
                    ' its name.
                    NoteItem = myPath.Items.Add("IPM.Post.Note")
                    NoteItem.UserProperties("AccountID").Value = myContactItem.UserProperties("AccountID").Value
                    NoteItem.UserProperties("ContactID").Value = myContactItem.UserProperties("ContactID").Value
                    NoteItem.UserProperties("Account Manager").Value = myContactItem.UserProperties("Account Manager").Value
                    NoteItem.UserProperties("Team").Value = myContactItem.UserProperties("Team").Value
                    NoteItem.UserProperties("Alignment").Value = myContactItem.UserProperties("Alignment").Value

                    NoteItem.UserProperties("Account Name").Value = myContactItem.CompanyName
                    NoteItem.UserProperties("Contact Name").Value = myContactItem.FullName
                    NoteItem.UserProperties("Type").Value = "Email (Received)" & "(STARTUP)"
                    NoteItem.UserProperties("NoteID").Value = objMsg.EntryID
                    NoteItem.Subject = objMsg.Subject
                    NoteItem.Body = vbCrLf & vbCrLf & objMsg.Body
                    NoteItem.UserProperties("Activity Date").Value = objMsg.SentOn
                    NoteItem.UserProperties("Original Sender").Value = objMsg.SenderName
                    NoteItem.UserProperties("Original Sent Time").Value = objMsg.SentOn

                    ' this keeps email to 50,000 files at most
                    Dim objSubKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\" + "Microsoft\\" + "Office\\" + "9.0" + "\\Outlook\\Options\\" + "SalesOutlook" + "")
                    Dim myOneDrivePath As String = ""
                    myOneDrivePath = objSubKey.GetValue("OneDrivePath", "")
                    objSubKey.Close()

                    If myOneDrivePath <> "" Then
                        ' need to determine account for external storage
                        AccountPath = Trim(NoteItem.UserProperties("Account Name").Value)
                        If AccountPath = "" Then
                            AccountPath = Trim(NoteItem.UserProperties("Contact Name").Value)
                        End If
                        AccountPath = Replace(AccountPath, "'", " ", 1)
                        AccountPath = Replace(AccountPath, ":", " ", 1)
                        AccountPath = Replace(AccountPath, "\", " ", 1)
                        AccountPath = Replace(AccountPath, "/", " ", 1)
                        AccountPath = Replace(AccountPath, "'", " ", 1)
                        AccountPath = Replace(AccountPath, ",", " ", 1)
                        AccountPath = Replace(AccountPath, "  ", " ", 1)
                        AccountPath = Replace(AccountPath, "?", " ", 1)
                        AccountPath = Replace(AccountPath, "&", " ", 1)
                        AccountPath = Replace(AccountPath, "*", " ", 1)
                        AccountPath = Replace(AccountPath, vbCrLf, " ", 1)
                        AccountPath = Replace(AccountPath, vbTab, " ", 1)
                        AccountPath = Replace(AccountPath, "#", " ", 1)
                        AccountPath = Replace(AccountPath, "!", " ", 1)
                        AccountPath = Replace(AccountPath, "+", " ", 1)
                        AccountPath = Replace(AccountPath, "|", " ", 1)
                        AccountPath = Replace(AccountPath, "=", " ", 1)
                        AccountPath = Replace(AccountPath, "$", " ", 1)
                        AccountPath = Replace(AccountPath, "@", " ", 1)
                        AccountPath = Replace(AccountPath, ">", " ", 1)
                        AccountPath = Replace(AccountPath, "<", " ", 1)
                        AccountPath = Replace(AccountPath, "`", " ", 1)
                        AccountPath = Replace(AccountPath, Chr(34), " ", 1)
                        AccountPath = Replace(AccountPath, "%", " ", 1)
                        AccountPath = Replace(AccountPath, "~", " ", 1)
                        AccountPath = Replace(AccountPath, ".", " ", 1)
                        AccountPath = Trim(AccountPath)
                        AccountPath = "\" + AccountPath + "\"
                    End If
                    If myOneDrivePath <> "" Then
                        myOneDrivePath = myOneDrivePath + AccountPath
                    End If

                    If Not System.IO.Directory.Exists(myOneDrivePath) Then System.IO.Directory.CreateDirectory(myOneDrivePath)
                    dFolderSize = System.IO.Directory.GetFiles(myOneDrivePath, "*.eml").Count
                    If dFolderSize > 49990 Then
                        myOneDrivePath = ""
                    End If

                    If myOneDrivePath = "" Then
                        myAttachments = NoteItem.Attachments
                        myAttachments.Add(objMsg, , 1)
                    Else
                        ' The Exchange-branch file name has no "-Received-" part and no user name,
                        ' only account, contact, subject and sent time.
                        SaveName = Trim(NoteItem.UserProperties("Account Name").Value) & "-" & NoteItem.UserProperties("Contact Name").Value & "-" & objMsg.Subject & "-" & CStr(objMsg.SentOn)
                        SaveName = Replace(SaveName, ":", " ", 1)
                        SaveName = Replace(SaveName, "\", " ", 1)
                        SaveName = Replace(SaveName, "/", " ", 1)
                        SaveName = Replace(SaveName, "'", " ", 1)
                        SaveName = Replace(SaveName, ",", " ", 1)
                        SaveName = Replace(SaveName, ".", " ", 1)
                        SaveName = Replace(SaveName, "  ", " ", 1)
                        SaveName = Replace(SaveName, "?", " ", 1)
                        SaveName = Replace(SaveName, "&", " ", 1)
                        SaveName = Replace(SaveName, "*", " ", 1)
                        SaveName = Replace(SaveName, vbCrLf, " ", 1)
                        SaveName = Replace(SaveName, vbTab, " ", 1)
                        SaveName = Replace(SaveName, "#", " ", 1)
                        SaveName = Replace(SaveName, "!", " ", 1)
                        SaveName = Replace(SaveName, "+", " ", 1)
                        SaveName = Replace(SaveName, "|", " ", 1)
                        SaveName = Replace(SaveName, "=", " ", 1)
                        SaveName = Replace(SaveName, "$", " ", 1)
                        SaveName = Replace(SaveName, "@", " ", 1)
                        SaveName = Replace(SaveName, "`", " ", 1)
                        SaveName = Replace(SaveName, Chr(34), " ", 1)
                        SaveName = Replace(SaveName, "~", " ", 1)
                        SaveName = Replace(SaveName, "(", " ", 1)
                        SaveName = Replace(SaveName, ")", " ", 1)
                        SaveName = Replace(SaveName, "%", " ", 1)
                        SaveName = Replace(SaveName, ">", " ", 1)
                        SaveName = Replace(SaveName, "<", " ", 1)
                        If Len(myOneDrivePath & SaveName) >= 250 Then
                            Dim myLen As Int16
                            myLen = Len(myOneDrivePath & SaveName) - 250
                            SaveName = Mid(SaveName, 1, Len(SaveName) - myLen)
                        End If
                        Err.Clear()
                        objMsg.SaveAs(myOneDrivePath + SaveName + ".eml", Redemption.rdoSaveAsType.olRFC822)
                        If Err.Number <> 0 Then
                            LogWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & i)
                            GoTo NextItemToCheck
                        End If
                        ' this creates the string for the url, onedrive and sharepoint are either / or \\ we need to cover all bases in command utility
                        NoteItem.UserProperties("OneDriveAttachment").Value = AccountPath + SaveName + ".eml"
                    End If

                    ' Err is cleared before the log write and Post and checked right after Post,
                    ' so any error from either sends the item to the next index.
                    Err.Clear()

                    LogWriter.WriteLine("Saving Email: " & myContactItem.FullName & " " & NoteItem.Subject & " - Record: " & i)
                    NoteItem.Post()
                    If Err.Number <> 0 Then
                        LogWriter.WriteLine("Error saving record: " & Err.Description & " - Record: " & i)
                        GoTo NextItemToCheck
                    End If
                    If objMsg.FlagStatus = Outlook.OlFlagStatus.olNoFlag Then objMsg.FlagStatus = Outlook.OlFlagStatus.olFlagComplete
                    objMsg.FlagRequest = "SO-Received" & " eMail Auto Filed"
                    objMsg.BillingInformation = "SO" & " Auto Filed " & "(STARTUP)"

                    Err.Clear()

                    ' As in the SMTP branch, this save stores the flag and billing text that
                    ' exclude the message from later runs.
                    objMsg.Save()
                    If Err.Number <> 0 Then
                        LogWriter.WriteLine("Email Record Not Updated: " & Err.Description & " - Record: " & i)
                    End If
                    ' Releases the sender object fetched for this item.
                    Sender = Nothing

                Else
                    LogWriter.WriteLine("Contact NOT Found: " & objMsg.Fields(SCA_PR_SENDER_EMAIL_ADDRESS) & " - Record: " & i)
                End If
            End If
' Every path for an item lands here, so per-item references are dropped before the next index;
' myPath is reset at the top of the loop instead.
NextItemToCheck:
            myContactItem = Nothing
            myAttachments = Nothing
            NoteItem = Nothing
            objMsg = Nothing
        Next
        ' The closing count is the size of the restricted collection after filing.
        LogWriter.WriteLine("Ending Process FileInboxItems: " & Now() & " - Records: " & olItem.Count)
        LogWriter.Close()

        MyInbox = Nothing
        olItem = Nothing
        MyNameSpace.Logoff()
        MyNameSpace = Nothing

        myAttachments = Nothing
        myPath = Nothing
        NoteItem = Nothing
        myContactItem = Nothing
        myNoteItem = Nothing
        SubFolder = Nothing
        aFolder = Nothing

        ' Written only after the whole loop, as the full Now() value; the next run keeps only its
        ' date part as the new window start.
        Registry.SetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\SalesOutlook", "FileInboxRunDate", Now())

        ' These assignments release the remaining references a second time; setting a reference
        ' that is already Nothing has no further effect.
        CF = Nothing
        myMailItem = Nothing
        olMsg = Nothing
        objMsg = Nothing
        NoteItem = Nothing
        myContactItem = Nothing
        myNoteItem = Nothing
        SubFolder = Nothing
        aFolder = Nothing
        xSO = Nothing
        Sender = Nothing
        myExplorer = Nothing
        UDP = Nothing
        MyInbox = Nothing
        olItem = Nothing
        MyNameSpace.Logoff()
        MyNameSpace = Nothing
        myContact = Nothing
        myAttachments = Nothing
        myPath = Nothing
    End Sub


End Module
