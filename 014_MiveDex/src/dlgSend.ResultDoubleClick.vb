' Files an Outlook email against a CRM-style record when the user double-clicks a row in the
' dialog's result grid. The row either names an existing contact, account or post, or gives an
' email address that is looked up in the "Account Contacts" folder. If no contact matches, the
' user may create one, which is filled from the mail body and an optional account picked from a
' list. In both cases a note post is written that copies the record's IDs and either stores the
' mail as an .eml file under a per-account folder or embeds it as an attachment. Settings come
' from one registry key under the current user, and the Redemption session is the only path used
' to write .eml files.
Imports System.Security.Cryptography
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports MadMilkman.Ini
Imports Microsoft.Office
Imports System.ComponentModel
Imports Redemption

Partial Public Class dlgSend
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles a double-click on any grid cell. It resolves the selected row to a record, creates a
    ''' note for the mail held in oSafeCurMail and then always ends at Cleanup, which closes and
    ''' disposes the dialog. SearchClicked and oSafeCurMail are form-level state that this handler
    ''' reads, and it clears oSafeCurMail at the end.
    ''' </summary>
    Private Sub lstItem_CellContentDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        ' oCurItem is late-bound Object so that the same property calls work whether the record is
        ' a ContactItem or a custom post item.
        Dim oCurItem, accountEntryID As Object
        Dim oDefaultAccount As Outlook.PostItem
        Dim oAttachments As Outlook.Attachments
        Dim answer As Integer
        Dim rdoSession As Redemption.RDOSession
        Dim SafeMail As Redemption.SafeMailItem
        Dim rdoMail As Redemption.RDOMail

        Dim targetCategory As String

        Dim lastpath, searchName As String
        Dim Searchstring, AccountName1, myString As String
        Dim outlookApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application

        Dim OneDrivePath, tempPath As String
        Dim onedriveFiles As Double
        Dim j As Short

        Dim rkey As RegistryKey
        Dim AccountFolderID As String
        Dim StoreID As String
        Dim SearchEnabled As String
        Dim Alignment As String
        Dim userName As String

        ' CreateSubKey opens the key, or creates it if it is absent. Convert.ToString turns a
        ' missing value into an empty string, so every setting below is "" rather than Nothing
        ' when unset.
        rkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        AccountFolderID = Convert.ToString(rkey.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(rkey.GetValue("SalesOutlookStoreID"))
        SearchEnabled = Convert.ToString(rkey.GetValue("EnableDesktopSearch"))
        targetCategory = Convert.ToString(rkey.GetValue("SavedEmailFolder"))
        Alignment = Convert.ToString(rkey.GetValue("Alignment"))
        userName = Convert.ToString(rkey.GetValue("UserName"))

        ' From here on any failing statement is skipped silently. For that reason the code later
        ' tests TypeName(...) = "Nothing" and Err.Number instead of relying on exceptions.
        On Error Resume Next

        ' The account root folder is located by the entry ID and store ID read from the registry.
        ' Every folder used below ("Account Contacts", "Notes", "Drop Downs", the saved-email
        ' folder) is a child of it.
        Dim AccountFolder As Outlook.Folder = outlookApp.Session.GetFolderFromID(AccountFolderID, StoreID)

        Dim InsertNote As Outlook.PostItem
        Dim items As Outlook.Items

        Dim subfolder As Outlook.MAPIFolder
        subfolder = Nothing

        On Error Resume Next

        ' The RDO session is created only when the add-in has a OneDrive path. It is needed later
        ' only for rdoMail.SaveAs, which writes the .eml file.
        If Globals.SalesOutlook_AddIn.OneDrivePath <> "" Then
            rdoSession = CreateObject("SalesOutlookOMG.RDOSession")
            rdoSession.Logon()
        End If

        ' With no selected row there is nothing to file, so control goes straight to Cleanup,
        ' which closes the dialog.
        If lstItem.SelectedRows.Count <= 0 Then GoTo Cleanup

        ' The first cell holds either a name or an email address. With no "@", or when the grid
        ' came from a search, column 6 holds an entry ID that is opened directly. Otherwise the
        ' cell is treated as an address to look up.
        If InStr(lstItem.SelectedRows(0).Cells(0).Value.ToString, "@") = 0 Or SearchClicked = True Then

            oCurItem = outlookApp.Session.GetItemFromID(lstItem.SelectedRows(0).Cells(6).Value.ToString)

        Else
            searchName = lstItem.SelectedRows(0).Cells(0).Value.ToString

            ' Builds a DASL filter that matches the name as a substring of any of three named
            ' contact properties. Single quotes are doubled so that a name such as O'Neil stays
            ' inside the quoted literal.
            Searchstring = _
                  "@SQL=" & _
                  """" & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f""" & " Like '%" & Replace(SearchName, "'", "''") & "%' OR " & _
                    """http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & Replace(SearchName, "'", "''") & "%' OR " & _
                      """http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & Replace(SearchName, "'", "''") & "%'"


            Dim items5 As Outlook.Items
            items5 = AccountFolder.Folders("Account Contacts").Items.Restrict(Searchstring)

            Dim contactCount As Integer = 0
            contactCount = items5.Count


            ' Only the first matching contact is used when several contacts share the address.
            If contactCount > 0 Then
                oCurItem = items5.Item(1)
            Else

                ' The sender fields are read before the prompt. SenderName is replaced by the
                ' address's local part if the user chooses to create a contact.
                Dim SenderEmail = oSafeCurMail.SenderEmailAddress
                Dim SenderName As String = oSafeCurMail.SenderName
                answer = MsgBox("SalesOutlook Account/Contact " & SearchName & " NOT FOUND!" & Chr(13) & "Would you like to Create an Account/Contact", vbYesNo, "SalesOutlook")
                If answer = vbYes Then
                    SenderName = Mid(SearchName, 1, InStr(1, SearchName, "@") - 1)
                    Dim url As String = Mid(SearchName, InStr(1, SearchName, "@") + 1, Len(SearchName))
                    If InStr(1, url, ".com") = 0 Then
                        AccountName1 = url
                    Else
                        AccountName1 = Mid(url, 1, InStr(1, url, ".com") - 1)
                    End If

                    url = "www." & Mid(SearchName, InStr(1, SearchName, "@") + 1, Len(SearchName))

                    Dim CurrentID As String
                    CurrentID = Mapping.GenerateID

                    Dim NewContact4 As Outlook.ContactItem
                    ' The contact is added with the custom "Account Contact" message class, so the
                    ' user properties set below exist on the form.
                    NewContact4 = AccountFolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")
                    Dim mail As Outlook.MailItem
                    ' The text for address and phone scraping comes from the mail open in the
                    ' active inspector, not from the grid row.
                    mail = Globals.SalesOutlook_AddIn.Application.ActiveInspector.CurrentItem

                    ' The body is scanned line by line. Each line is tested against both patterns,
                    ' and a later matching line overwrites an earlier one, so the last match in
                    ' the body wins.
                    Dim source() As String = Split(mail.Body, vbCrLf)
                    Dim dest As String


                    ' This pattern relies on IgnorePatternWhitespace. Its spaces and (?# )
                    ' comments are ignored, and ^...$ anchor it to a whole line. A line such as
                    ' "12 Main Street Ste 4" matches, with "Ste 4" as the optional second address
                    ' part.
                    Dim regexStreetAddress As String = _
                          "^ (?# beginning of line or sentence)" & _
                          "(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)" & _
                          "\s+(?<Street>.+?) (?# at least one space followed by any char at least once)" & _
                          "\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"


                    ' Matches an optional "+" country code of one to three digits, an optional
                    ' leading 1, and then 3-3-4 digits with optional bracket, dot, dash or space
                    ' separators. The captured text can include one leading whitespace character.
                    Dim regexPhoneNumber As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"

                    Dim regexAddress As New Regex(regexStreetAddress, RegexOptions.IgnorePatternWhitespace)
                    Dim regexPhone As New Regex(regexPhoneNumber, RegexOptions.IgnorePatternWhitespace)


                    For Each dest In source

                        Dim matchAddress As Match = regexAddress.Match(dest)
                        Dim matchPhone As Match = regexPhone.Match(dest)

                        If matchAddress.Success Then
                            ' Match.ToString returns the whole matched line, and that line is
                            ' assigned as the full business address.
                            NewContact4.BusinessAddress = matchAddress.ToString
                        End If

                        If matchPhone.Success Then
                            NewContact4.BusinessTelephoneNumber = matchPhone.ToString
                        End If

                    Next

                    ' A second prompt lets the user link the new contact to an existing account
                    ' instead of the values taken from the email domain.
                    answer = MsgBox("Would you like to Search For an Account? ", vbYesNo, "SalesOutlook")

                    If answer = vbYes Then
                        Me.Hide()
                        Dim sFromDomain As String
                        Dim iPosStart, iPosEnd As Integer
                        sFromDomain = oCurItem.SenderEmailAddress
                        iPosStart = InStr(sFromDomain, "@")
                        iPosEnd = InStr(Mid(sFromDomain, iPosStart, Len(sFromDomain) - iPosStart), ".") + iPosStart
                        Searchstring = _
                    "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & (Mid(sFromDomain, iPosStart, iPosEnd - iPosStart)) & "%'"

                        Dim objList As Object
                        Dim slist5(1, 1)
                        ' A late-bound list dialog is pointed at the same store and account
                        ' folder. It shows a searchable account list, and its slist result is a
                        ' 2-D array whose column 0 holds the chosen name and column 7 its entry
                        ' ID.
                        objList = CreateObject("ContactList.List")

                        'Set properties for selection in the list class
                        objList.storeid = StoreID
                        objList.folderid = AccountFolderID

                        objList.searchany("Search Accounts", "Account List")

                        If Not objList.DialogCancel Then
                            slist5 = objList.slist

                            ' A blank name ends the handler at this point without passing through
                            ' Cleanup. The dialog is therefore not hidden or disposed on this
                            ' path.
                            If slist5(0, 0) = "" Then
                                MsgBox("Name cannot be blank, Please try again.", vbExclamation + vbOKOnly, "SalesOutlook")
                                rkey.Close()
                                Exit Sub
                            End If
                            accountEntryID = slist5(0, 7)

                            ' The chosen account record is opened by entry ID in the account
                            ' folder's store. Its IDs, owner, team and alignment are copied so
                            ' that the contact is tied to that account.
                            oDefaultAccount = outlookApp.Session.GetItemFromID(accountEntryID, AccountFolder.StoreID)

                            NewContact4.UserProperties("Account Name").Value = oDefaultAccount.UserProperties("Account Name").Value
                            NewContact4.UserProperties("AccountID").Value = oDefaultAccount.UserProperties("AccountID").Value
                            NewContact4.UserProperties("Contact Name").Value = oDefaultAccount.UserProperties("Contact Name").Value
                            NewContact4.UserProperties("Inquiry Name").Value = oDefaultAccount.Subject
                            NewContact4.UserProperties("Inquiry ID").Value = oDefaultAccount.UserProperties("Inquiry ID").Value
                            NewContact4.UserProperties("Account Manager").Value = oDefaultAccount.UserProperties("Account Manager").Value
                            NewContact4.UserProperties("Team").Value = oDefaultAccount.UserProperties("Team").Value
                            NewContact4.UserProperties("Alignment").Value = oDefaultAccount.UserProperties("Alignment").Value
                            AccountName1 = oDefaultAccount.UserProperties("Account Name").Value
                            NewContact4.CompanyName = oDefaultAccount.UserProperties("Account Name").Value

                            ' Phone and address fields from the account are used only where the
                            ' body scan found nothing. The five address parts are filled only if
                            ' BusinessAddress is still empty.
                            If NewContact4.BusinessTelephoneNumber = "" Then NewContact4.BusinessTelephoneNumber = oDefaultAccount.UserProperties("AccountPhone").Value
                            If NewContact4.BusinessAddress = "" Then
                                NewContact4.BusinessAddressStreet = oDefaultAccount.UserProperties("AccountAddress1").Value
                                NewContact4.BusinessAddressCity = oDefaultAccount.UserProperties("AccountCity").Value
                                NewContact4.BusinessAddressState = oDefaultAccount.UserProperties("AccountState").Value
                                NewContact4.BusinessAddressPostalCode = oDefaultAccount.UserProperties("Accountzip").Value
                                NewContact4.BusinessAddressCountry = oDefaultAccount.UserProperties("AccountCountry").Value
                            End If
                        Else
                            ' If the account dialog is cancelled, the contact stands alone. It
                            ' gets the generated ID and the current user as both manager and team.
                            NewContact4.UserProperties("ContactID").Value = CurrentID
                            NewContact4.UserProperties("Account Manager").Value = Mapping.GetUserName
                            NewContact4.UserProperties("Team").Value = Mapping.GetUserName
                            NewContact4.UserProperties("Alignment").Value = Alignment
                        End If

                    End If

                    ' This runs for every new contact. When an account was picked, AccountName1
                    ' was already set to that account's name, so the values agree. Otherwise the
                    ' name comes from the email domain.
                    NewContact4.UserProperties("Account Name").Value = AccountName1
                    NewContact4.CompanyName = AccountName1
                    NewContact4.UserProperties("ContactID").Value = CurrentID

                    NewContact4.WebPage = url

                    NewContact4.FullName = SenderName

                    NewContact4.Subject = SenderName
                    NewContact4.Email1Address = SearchName

                    ' The contact is shown for the user to review. This handler does not call Save
                    ' on it.
                    NewContact4.Display()


                    lastpath = ""

                    subfolder = AccountFolder.Folders("Notes")

                    ' The note for the new contact copies its IDs. NoteID is set to the mail's
                    ' entry ID, which is the key the duplicate check further down looks for.
                    InsertNote = subfolder.Items.Add("IPM.Post.Note")
                    InsertNote.UserProperties("AccountID").Value = NewContact4.UserProperties("AccountID").Value
                    InsertNote.UserProperties("ContactID").Value = NewContact4.UserProperties("ContactID").Value
                    InsertNote.UserProperties("Account Manager").Value = NewContact4.UserProperties("Account Manager").Value
                    InsertNote.UserProperties("Team").Value = NewContact4.UserProperties("Team").Value
                    InsertNote.UserProperties("Alignment").Value = NewContact4.UserProperties("Alignment").Value
                    InsertNote.UserProperties("NSAccountID").Value = oCurItem.UserProperties("NSAccountID").value
                    InsertNote.UserProperties("Account Name").Value = NewContact4.CompanyName
                    InsertNote.UserProperties("Contact Name").Value = NewContact4.FullName
                    InsertNote.UserProperties("NoteID").Value = oSafeCurMail.EntryID
                    InsertNote.UserProperties("Type").Value = "Email (Received)"
                    InsertNote.Subject = oSafeCurMail.Subject
                    InsertNote.UserProperties("Original Sender").Value = oSafeCurMail.SenderName
                    InsertNote.UserProperties("Original Sent Time").Value = oSafeCurMail.SentOn
                    InsertNote.UserProperties("Activity Date").Value = oSafeCurMail.SentOn

                    ' The key is reopened before OneDrivePath is read, so the value is fetched
                    ' fresh from the registry at this point.
                    rkey.Close()
                    rkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                    OneDrivePath = CStr(rkey.GetValue("OneDrivePath", ""))

                    If OneDrivePath <> "" Then


                            ' The folder name under the OneDrive base is the account name, or the
                            ' contact name if the account name is blank. Characters unfit for a
                            ' path become spaces. "  " is collapsed only once and before later
                            ' replacements, so "A/B & Co." becomes "A B   Co.". The result is
                            ' wrapped as "\A B   Co.\" so that it joins the base path and the file
                            ' name.
                            lastpath = Trim(InsertNote.UserProperties("Account Name").Value)

                            If lastpath = "" Then lastpath = Trim(InsertNote.UserProperties("Contact Name").Value)
                            lastpath = Replace(lastpath, "'", " ")
                            lastpath = Replace(lastpath, ":", " ")
                            lastpath = Replace(lastpath, "\", " ")
                            lastpath = Replace(lastpath, "/", " ")
                            lastpath = Replace(lastpath, "'", " ")
                            lastpath = Replace(lastpath, ",", " ")
                            lastpath = Replace(lastpath, "  ", " ")
                            lastpath = Replace(lastpath, "?", " ")
                            lastpath = Replace(lastpath, "&", " ")
                            lastpath = Replace(lastpath, "*", " ")
                            lastpath = Replace(lastpath, vbCrLf, " ")
                            lastpath = Replace(lastpath, vbTab, " ")
                            lastpath = Replace(lastpath, "#", " ")
                            lastpath = Replace(lastpath, "!", " ")
                            lastpath = Replace(lastpath, "+", " ")
                            lastpath = Replace(lastpath, "|", " ")
                            lastpath = Replace(lastpath, "=", " ")
                            lastpath = Replace(lastpath, "$", " ")
                            lastpath = Replace(lastpath, "@", " ")
                            lastpath = Replace(lastpath, ">", " ")
                            lastpath = Replace(lastpath, "<", " ")
                            lastpath = Replace(lastpath, "`", " ")
                            lastpath = Replace(lastpath, """", " ")
                            lastpath = Replace(lastpath, "%", " ")
                            lastpath = Replace(lastpath, "~", " ")
                            lastpath = Replace(lastpath, "(", " ")
                            lastpath = Replace(lastpath, ")", " ")
                            lastpath = Trim(lastpath)
                            lastpath = "\" & lastpath & "\"

                        If OneDrivePath <> "" Then
                            OneDrivePath = OneDrivePath & lastpath
                        End If


                        ' The per-account folder is created on first use, so the SaveAs below
                        ' always has a target directory.
                        If Not System.IO.Directory.Exists(OneDrivePath) Then
                            System.IO.Directory.CreateDirectory(OneDrivePath)
                        End If
                        onedriveFiles = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count()

                        ' The file name joins account name, "-Received--", subject, Windows user
                        ' name and received time. Dots are replaced as well, so the only extension
                        ' is the ".eml" added later, and the ":" and "/" from the time string
                        ' become spaces.
                        tempPath = Trim(InsertNote.UserProperties("Account Name").Value) & "-Received--" & oSafeCurMail.Subject & "-" & userName & "-" & oSafeCurMail.ReceivedTime
                        tempPath = Replace(tempPath, ":", " ")
                        tempPath = Replace(tempPath, "\", " ")
                        tempPath = Replace(tempPath, "/", " ")
                        tempPath = Replace(tempPath, "'", " ")
                        tempPath = Replace(tempPath, ",", " ")
                        tempPath = Replace(tempPath, ".", " ")
                        tempPath = Replace(tempPath, "  ", " ")
                        tempPath = Replace(tempPath, "?", " ")
                        tempPath = Replace(tempPath, "&", " ")
                        tempPath = Replace(tempPath, "*", " ")
                        tempPath = Replace(tempPath, vbCrLf, " ")
                        tempPath = Replace(tempPath, vbTab, " ")
                        tempPath = Replace(tempPath, "#", " ")
                        tempPath = Replace(tempPath, "!", " ")
                        tempPath = Replace(tempPath, "+", " ")
                        tempPath = Replace(tempPath, "|", " ")
                        tempPath = Replace(tempPath, "=", " ")
                        tempPath = Replace(tempPath, "$", " ")
                        tempPath = Replace(tempPath, "@", " ")
                        tempPath = Replace(tempPath, "`", " ")
                        tempPath = Replace(tempPath, """", " ")
                        tempPath = Replace(tempPath, "~", " ")
                        tempPath = Replace(tempPath, "%", " ")
                        tempPath = Replace(tempPath, ">", " ")
                        tempPath = Replace(tempPath, "<", " ")


                        ' Caps the folder path plus file name at 250 characters by cutting the end
                        ' of the file name. For a combined length of 260, j is 10 and ten
                        ' characters are removed. At exactly 250, j is 0 and nothing changes.
                        If Len(OneDrivePath & tempPath) >= 250 Then
                            j = Len(OneDrivePath & tempPath) - 250
                            tempPath = Mid(tempPath, 1, Len(tempPath) - j)
                        End If

                        ' Redemption wraps the Outlook mail so that it can be written as an RFC
                        ' 822 (.eml) file.
                        rdoMail = rdoSession.GetRDOObjectFromOutlookObject(oSafeCurMail)
                        SafeMail = CreateObject("SalesOutlookOMG.SafeMailItem")
                        SafeMail.Item = oSafeCurMail

                        rdoMail.SaveAs(OneDrivePath & tempPath & ".eml", rdoSaveAsType.olRFC822)
                        ' The note stores the path relative to the OneDrive base,
                        ' "\folder\file.eml", not the full local path.
                        InsertNote.UserProperties("OneDriveAttachment").Value = lastpath & tempPath & ".eml"
                        SafeMail = Nothing

                    Else

                        ' Without a OneDrive path, the mail itself is embedded in the note as a
                        ' by-value attachment.
                        oAttachments = InsertNote.Attachments
                            oAttachments.Add(oSafeCurMail, , OlAttachmentType.olByValue)
                    End If

                    ' The contact is stamped with the time and kind of the latest activity.
                    NewContact4.UserProperties("Last Activity Date").Value = Now
                    NewContact4.UserProperties("Last Activity Type").Value = "Email- Received"

                    ' The error state is cleared first, so Err.Number after Save reflects only the
                    ' save and not earlier skipped errors.
                    Err.Clear()
                    InsertNote.Save()

                    If Err.Number <> 0 Then MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")

                    Me.Hide()
                    GoTo Cleanup
                End If
                End If
        End If

            ' This is the main filing path for an existing record in oCurItem. The note folder is
            ' the configured saved-email folder, defaulting to "Email".
            Dim value As String

            value = Convert.ToString(rkey.GetValue("SavedEmailFolder"))

            Dim targetFolder As String
            targetFolder = value
            If targetFolder = "" Then targetFolder = "Email"
            subfolder = AccountFolder.Folders(targetFolder)
            ' If that folder is missing, the lookup fails silently and leaves subfolder as
            ' Nothing. The notes then go to "Notes" instead.
            If TypeName(subfolder) = "Nothing" Then
                subfolder = AccountFolder.Folders("Notes")
        End If
            ' A mail with no entry ID is saved first. Saving gives it an ID, which the duplicate
            ' check and NoteID need.
            If TypeName(oSafeCurMail.EntryID) = "Nothing" Then
                oSafeCurMail.Save()
            End If


            ' Searches the target folder for notes whose NoteID equals this mail's entry ID. Any
            ' hit means the mail was already filed, and the user must confirm before another note
            ' is made.
            items = subfolder.Items.Restrict("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID"" = '" & _
                                                              oSafeCurMail.EntryID & "'")

            If TypeName(items) <> "Nothing" Then

                If items.Count > 0 Then
                    answer = MsgBox("This email was already saved for " & items.Item(1).UserProperties("Contact Name").value & vbCr & "Would you like to Create it anyway?", vbYesNo, "SalesOutlook")
                    If answer = vbYes Then
                    Else
                        Me.Hide()
                        GoTo Cleanup
                    End If

                End If
            End If

            Dim DropDownItem As Outlook.PostItem
            ' The "Drop Downs" folder holds a configuration item for opportunity emails. Its
            ' "Other" property names which property of the selected record supplies a subject
            ' prefix.
            DropDownItem = AccountFolder.Folders("Drop Downs").Items.Find("[RecordType]='Opportunity Email'")


        If TypeName(DropDownItem) <> "Nothing" Then
            myString = oCurItem.UserProperties(DropDownItem.UserProperties("Other").Value).Value
            If myString <> "" Then
                ' Prefixes the mail's own subject and saves the mail. With a dropdown subject
                ' "OPP#", a record value "1234" and the subject "Quote", the subject becomes
                ' "OPP#1234 - Quote". An empty value leaves the subject unchanged.
                oSafeCurMail.Subject = DropDownItem.Subject & myString & " - " & oSafeCurMail.Subject
                oSafeCurMail.Save()
            End If

            DropDownItem = Nothing

        End If

            ' The note copies the selected record's linking IDs. A property missing on that record
            ' is skipped under the error handling, which leaves the note's value unset.
            InsertNote = subfolder.Items.Add("IPM.Post.Note")
            InsertNote.UserProperties("AccountID").Value = oCurItem.UserProperties("AccountID").value
            InsertNote.UserProperties("ContactID").Value = oCurItem.UserProperties("ContactID").value
            InsertNote.UserProperties("OppID").Value = oCurItem.UserProperties("OppID").value
            InsertNote.UserProperties("Inquiry ID").Value = oCurItem.UserProperties("Inquiry ID").value
            InsertNote.UserProperties("Account Manager").Value = oCurItem.UserProperties("Account Manager").value
            InsertNote.UserProperties("Team").Value = oCurItem.UserProperties("Team").value
            InsertNote.UserProperties("Alignment").Value = oCurItem.UserProperties("Alignment").value
            InsertNote.UserProperties("NoteID").Value = oCurItem.UserProperties("NoteID").value
            InsertNote.UserProperties("ApptID").Value = oCurItem.UserProperties("ApptID").value
            InsertNote.UserProperties("TaskID").Value = oCurItem.UserProperties("TaskID").value
            InsertNote.UserProperties("Opportunity Name").Value = oCurItem.UserProperties("Opportunity Name").value
            InsertNote.UserProperties("Activity Date").Value = Now
            InsertNote.UserProperties("NSAccountID").Value = oCurItem.UserProperties("NSAccountID").value
        ' A sent year after 2040 is treated as having no real send time. Activity date and sent
        ' time fall back to now, and the sender falls back to the Windows user name.
        If Year(oSafeCurMail.SentOn) > 2040 Then
                InsertNote.UserProperties("Activity Date").Value = Now
                InsertNote.UserProperties("Original Sender").Value = userName
                InsertNote.UserProperties("Original Sent Time").Value = Now
            Else
                InsertNote.UserProperties("Activity Date").Value = oSafeCurMail.SentOn
                InsertNote.UserProperties("Original Sender").Value = oSafeCurMail.SenderName
                InsertNote.UserProperties("Original Sent Time").Value = oSafeCurMail.SentOn
            End If


            ' This overwrites the NoteID copied from the record with the mail's entry ID, which is
            ' the value the duplicate search matches on.
            InsertNote.UserProperties("NoteID").Value = oSafeCurMail.EntryID


            'Account Name Property
        If TypeName(oCurItem) = "ContactItem" Then
            InsertNote.UserProperties("Account Name").Value = oCurItem.CompanyName
            InsertNote.UserProperties("Contact Name").Value = oCurItem.FullName
        Else
            Select Case oCurItem.MessageClass
                Case "IPM.Post.CustomerService"
                    InsertNote.UserProperties("Account Name").Value = oCurItem.UserProperties("Account Name").value
                    InsertNote.UserProperties("Contact Name").Value = oCurItem.UserProperties("Contact Name").value
                Case "IPM.Post.Opportunity"
                InsertNote.UserProperties("Account Name").Value = oCurItem.UserProperties("Account Name").value
                    InsertNote.UserProperties("Opportunity Name").Value = oCurItem.UserProperties("Name").value
                    InsertNote.UserProperties("Contact Name").Value = oCurItem.UserProperties("Contact1").value
                Case "IPM.Post.SalesOutlook_2000"

                InsertNote.UserProperties("Account Name").Value = oCurItem.UserProperties("Account Name").value
                Case Else
                    InsertNote.UserProperties("Account Name").Value = oCurItem.UserProperties("Account Name").value
                InsertNote.UserProperties("Contact Name").Value = oCurItem.UserProperties("Contact Name").value

            End Select
        End If

        'Type & Subject
        InsertNote.UserProperties("Type").Value = cbEmailType.Text
        ' Type and subject come from the dialog's controls, not from the mail. The note body is
        ' the mail's HTML body with two line breaks placed in front of it.
        InsertNote.Subject = txtSubject.Text
        InsertNote.HTMLBody = vbCrLf & vbCrLf & oSafeCurMail.HTMLBody
            rkey.Close()
            rkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            OneDrivePath = CStr(rkey.GetValue("OneDrivePath", ""))

            If OneDrivePath <> "" Then

            ' The folder name is built exactly as in the new-contact path: account name or contact
            ' name, with unsafe characters turned into spaces, wrapped in backslashes.
            lastpath = Trim(InsertNote.UserProperties("Account Name").Value)

            If lastpath = "" Then lastpath = Trim(InsertNote.UserProperties("Contact Name").Value)
                lastpath = Replace(lastpath, "'", " ")
                lastpath = Replace(lastpath, ":", " ")
                lastpath = Replace(lastpath, "\", " ")
                lastpath = Replace(lastpath, "/", " ")
                lastpath = Replace(lastpath, "'", " ")
                lastpath = Replace(lastpath, ",", " ")
                lastpath = Replace(lastpath, "  ", " ")
                lastpath = Replace(lastpath, "?", " ")
                lastpath = Replace(lastpath, "&", " ")
                lastpath = Replace(lastpath, "*", " ")
                lastpath = Replace(lastpath, vbCrLf, " ")
                lastpath = Replace(lastpath, vbTab, " ")
                lastpath = Replace(lastpath, "#", " ")
                lastpath = Replace(lastpath, "!", " ")
                lastpath = Replace(lastpath, "+", " ")
                lastpath = Replace(lastpath, "|", " ")
                lastpath = Replace(lastpath, "=", " ")
                lastpath = Replace(lastpath, "$", " ")
                lastpath = Replace(lastpath, "@", " ")
                lastpath = Replace(lastpath, ">", " ")
                lastpath = Replace(lastpath, "<", " ")
                lastpath = Replace(lastpath, "`", " ")
                lastpath = Replace(lastpath, """", " ")
                lastpath = Replace(lastpath, "%", " ")
                lastpath = Replace(lastpath, "~", " ")
                lastpath = Replace(lastpath, "(", " ")
                lastpath = Replace(lastpath, ")", " ")
                lastpath = Trim(lastpath)
                lastpath = "\" & lastpath & "\"

            If OneDrivePath <> "" Then
                OneDrivePath = OneDrivePath & lastpath
            End If


            If Not System.IO.Directory.Exists(OneDrivePath) Then
                System.IO.Directory.CreateDirectory(OneDrivePath)
            End If
            onedriveFiles = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count()

            ' When the account folder already holds more than 49,990 .eml files, clearing
            ' OneDrivePath sends the code down the attachment branch below instead of writing
            ' another file.
            If onedriveFiles > 49990 Then
                OneDrivePath = ""
            End If


            ' Unlike the new-contact path, this file name also carries the contact name and uses a
            ' single dash after "Received".
            tempPath = Trim(InsertNote.UserProperties("Account Name").Value) & "-Received-" & InsertNote.UserProperties("Contact Name").Value & "-" & oSafeCurMail.Subject & "-" & userName & "-" & oSafeCurMail.ReceivedTime
            tempPath = Replace(tempPath, ":", " ")
            tempPath = Replace(tempPath, "\", " ")
            tempPath = Replace(tempPath, "/", " ")
            tempPath = Replace(tempPath, "'", " ")
            tempPath = Replace(tempPath, ",", " ")
            tempPath = Replace(tempPath, ".", " ")
            tempPath = Replace(tempPath, "  ", " ")
            tempPath = Replace(tempPath, "?", " ")
            tempPath = Replace(tempPath, "&", " ")
            tempPath = Replace(tempPath, "*", " ")
            tempPath = Replace(tempPath, vbCrLf, " ")
            tempPath = Replace(tempPath, vbTab, " ")
            tempPath = Replace(tempPath, "#", " ")
            tempPath = Replace(tempPath, "!", " ")
            tempPath = Replace(tempPath, "+", " ")
            tempPath = Replace(tempPath, "|", " ")
            tempPath = Replace(tempPath, "=", " ")
            tempPath = Replace(tempPath, "$", " ")
            tempPath = Replace(tempPath, "@", " ")
            tempPath = Replace(tempPath, "`", " ")
            tempPath = Replace(tempPath, """", " ")
            tempPath = Replace(tempPath, "~", " ")
                tempPath = Replace(tempPath, "'", " ")
                tempPath = Replace(tempPath, "%", " ")
                tempPath = Replace(tempPath, ">", " ")
                tempPath = Replace(tempPath, "<", " ")

                ' The same 250-character cap applies here. The cut is made from the end of the
                ' file name before ".eml" is added.
                If Len(OneDrivePath & tempPath) >= 250 Then
                    j = Len(OneDrivePath & tempPath) - 250
                    tempPath = Mid(tempPath, 1, Len(tempPath) - j)
                End If

                    rdoMail = rdoSession.GetRDOObjectFromOutlookObject(oSafeCurMail)
                    ' The error state is cleared so that failures before this point do not show up
                    ' in the save check below.
                    Err.Clear()

                    ' OneDrivePath can be empty here only because of the file-count limit. In that
                    ' case the mail is attached rather than written to disk.
                    If OneDrivePath <> "" Then
                        rdoMail.SaveAs(OneDrivePath & tempPath & ".eml", rdoSaveAsType.olRFC822)
                        InsertNote.UserProperties("OneDriveAttachment").Value = lastpath & tempPath & ".eml"
                    Else
                        oAttachments = InsertNote.Attachments
                        oAttachments.Add(oSafeCurMail, , OlAttachmentType.olByValue)
                    End If

                SafeMail = Nothing

            Else
                ' When no OneDrive path is configured at all, the mail is embedded in the note.
                oAttachments = InsertNote.Attachments
                oAttachments.Add(oSafeCurMail, , OlAttachmentType.olByValue)
            End If

        ' Err is reset so that only a failing Save triggers the message. On failure the
        ' mail-flagging step is skipped.
        Err.Clear()
        InsertNote.Save()
        If Err.Number <> 0 Then
            MsgBox("The note was not saved. " & Err.Description, vbCritical, "SalesOutlook Create Note")
            GoTo Cleanup
        End If

        ' Only mails whose Sent is true are changed. An unflagged mail is marked complete, and two
        ' text markers are written before the mail is saved again.
        If oSafeCurMail.Sent Then
            If oSafeCurMail.FlagStatus = OlFlagStatus.olNoFlag Then
                oSafeCurMail.FlagStatus = OlFlagStatus.olFlagComplete
            End If
            oSafeCurMail.FlagRequest = "SO User Filed"
            oSafeCurMail.BillingInformation = "SO Auto Filed"
            oSafeCurMail.Save()
        End If

' Every normal exit ends here. The dialog is hidden, the registry key closed, the mail and RDO
' session references released, and the form closed and disposed, so the dialog cannot be reused
' after a double-click.
Cleanup:
        Me.Hide()
        rkey.Close()
        oSafeCurMail = Nothing
        rdoSession = Nothing
        Me.Close()
        Me.Dispose()
    End Sub


End Class
