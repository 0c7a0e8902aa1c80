' Turns a received email into a new account contact and a linked note, and opens linked items from
' a tree. When the picture box is clicked, the sender of the first selected mail fills a new
' contact in the "Account Contacts" subfolder, and the body is scanned for an address and a phone
' number. If the user agrees, an account is looked up and chosen in a late-bound picker, and the
' chosen item's account fields are copied onto the contact. A note post in "Notes" then gets the
' contact's IDs and the mail, either as a saved .eml file name when a folder is set in the
' registry, or as an embedded attachment. Double-clicking a tree node opens the item whose entry
' ID is in its tag, with the item type chosen by the parent node's path.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Text.RegularExpressions

Partial Public Class SalesOutlookFormRegion
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

#Region "Form Region Events"

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        ' With On Error Resume Next, a failing statement is skipped and the next one runs, so
        ' later steps still run after a failed lookup or a missing user property.
        On Error Resume Next
        Dim mycontactid As String = ""
        Dim TempResults As Object = Nothing
        Dim mycontact As Outlook.ContactItem = Nothing
        Dim existingContact As Outlook.ContactItem = Nothing
        Dim mynewpost As Outlook.PostItem = Nothing
        ' FolderID and StoreID must identify the account root folder, because the "Account
        ' Contacts" and "Notes" subfolders are reached from it by name.
        Dim myfolder2 As Outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        mycontact = myfolder2.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")
        Dim mycurrentitem As Outlook.MailItem = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)
        Dim mypost As Outlook.PostItem = Nothing

        myemail = mycurrentitem.SenderEmailAddress
        mycontact.Email1Address = mycurrentitem.SenderEmailAddress
        mycontact.FullName = mycurrentitem.SenderName
        Dim EmailStart As Integer = 0
        Dim EmailEnd As Integer = 0
        EmailStart = InStr(myemail, "@")
        EmailEnd = InStr(Mid(myemail, EmailStart, Len(myemail) - EmailStart), ".") + EmailStart
        mycontact.CompanyName = Mid(myemail, EmailStart + 1, EmailEnd - EmailStart - 2)
        mycontact.UserProperties("Account Name").Value = mycontact.CompanyName

        Dim mybodystring As String() = Split(mycurrentitem.Body, vbNewLine)
        ' Under IgnorePatternWhitespace, literal spaces in the pattern are ignored and the (?#
        ' ...) parts are inline comments, so only \s matches whitespace. The match is anchored to
        ' a whole line that starts with digits, such as "12 Main Street Ste 4".
        Dim addressPattern As String = "^ (?# beginning of line or sentence)" & "(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)" & "\s+(?<Street>.+?) (?# at least one space followed by any char at least once)" & "\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"
        Dim PhonePattern As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"
        Dim mybodystring2 As String = ""
        Dim AddressCapture As New Regex(addressPattern, RegexOptions.IgnorePatternWhitespace)
        Dim PhoneCapture As New Regex(PhonePattern, RegexOptions.IgnorePatternWhitespace)
        ' Each body line is tested separately. A later matching line overwrites an earlier one, so
        ' the last matching address and the last matching phone are the ones kept.
        For Each mybodystring2 In mybodystring
            Dim m As Match = AddressCapture.Match(mybodystring2)
            Dim p As Match = PhoneCapture.Match(mybodystring2)
            If m.Success Then
                mycontact.BusinessAddress = m.ToString()
            End If
            If p.Success Then
                ' The matched text can include the leading whitespace captured by (?:\s|^).
                mycontact.BusinessTelephoneNumber = p.ToString()
            End If
        Next

        Dim myresult As Integer
        myresult = MsgBox("Would you like to Search For an Account? ", MsgBoxStyle.YesNo, "SalesOutlook")

        If myresult = MsgBoxResult.Yes Then
            Dim restrict As String = ""
            restrict = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & Mid(myemail, EmailStart, EmailEnd - EmailStart) & "%'"

            Dim accountPicker As Object = CreateObject("ContactList.List")
            accountPicker.storeid = StoreID
            accountPicker.folderid = FolderID
            ' Find returns the first matching contact or Nothing, and that result decides which
            ' restriction the picker receives.
            existingContact = myfolder2.Folders("Account Contacts").Items.Find(restrict)

            If existingContact Is Nothing Then
                ' Here the length is EmailEnd-EmailStart-2, so the account name searched for is
                ' "acme".
                mypost = myfolder2.Items.Find("[Account Name] = '" & Mid(myemail, EmailStart + 1, EmailEnd - EmailStart - 2) & "'")

                If mypost Is Nothing Then
                    ' CheckContact runs only when neither a contact nor an account post matched
                    ' the domain, as a fallback guess at the business address.
                    CheckContact(mybody, mycontact)
                Else
                    accountPicker.restrictclause = "[Account Name] = '" & Mid(myemail, EmailStart + 1, EmailEnd - EmailStart - 2) & "'"
                End If
                mypost = Nothing
            Else
                ' Single quotes in the company name are doubled so they don't end the quoted
                ' filter value.
                accountPicker.restrictclause = "[Account Name] = '" & Replace(existingContact.CompanyName, "'", "''") & "'"
            End If

            accountPicker.searchany("Search Accounts", "Account List")

            Dim mylist(1, 1) As Object
            If Not accountPicker.DialogCancel Then
                ' The first row of slist is the chosen entry, and column 7 of it is used as an
                ' entry ID below.
                mylist = accountPicker.slist
                If mylist(0, 0) = "" Then
                    MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
                    Exit Sub
                End If

                Dim entrynumber As Object = mylist(0, 7)
                Dim currentitem As Outlook.PostItem = Globals.ThisAddIn.Application.Session.GetItemFromID(entrynumber, myfolder2.StoreID)

                mycontact.UserProperties.Find("Account Name").Value = currentitem.UserProperties("Account Name").Value
                mycontact.UserProperties.Find("AccountID").Value = currentitem.UserProperties("AccountID").Value
                mycontact.UserProperties.Find("Inquiry Name").Value = currentitem.Subject
                mycontact.UserProperties.Find("Inquiry ID").Value = currentitem.UserProperties("Inquiry ID").Value
                mycontact.UserProperties.Find("Account Manager").Value = currentitem.UserProperties("Account Manager").Value
                mycontact.UserProperties.Find("Team").Value = currentitem.UserProperties("Team").Value
                mycontact.UserProperties.Find("Alignment").Value = currentitem.UserProperties("Alignment").Value
                ' The company name guessed from the email domain is replaced by the chosen
                ' account's name.
                mycontact.CompanyName = currentitem.UserProperties("Account Name").Value

                ' These checks read the local contact being built here.
                If mycontact.BusinessTelephoneNumber = "" Then
                    mycontact.BusinessTelephoneNumber = currentitem.UserProperties("AccountPhone").Value
                End If
                ' The structured address fields are filled only when neither the regex scan nor
                ' CheckContact set an address.
                If mycontact.BusinessAddress = "" Then
                    mycontact.BusinessAddressStreet = currentitem.UserProperties("AccountAddress1").Value
                    mycontact.BusinessAddressCity = currentitem.UserProperties("AccountCity").Value
                    mycontact.BusinessAddressState = currentitem.UserProperties("AccountState").Value
                    mycontact.BusinessAddressPostalCode = currentitem.UserProperties("Accountzip").Value
                    mycontact.BusinessAddressCountry = currentitem.UserProperties("AccountCountry").Value
                End If

            End If
        Else
        End If


        mycontactid = GenerateID()
        ' The contact ID set here is copied onto the note below, which links the two items.
        ' GenerateID returns a new value on each call, so every contact gets a distinct ID.
        mycontact.UserProperties("ContactID").Value = mycontactid
        mycontact.Display()

        mynewpost = myfolder2.Folders("Notes").Items.Add("IPM.Post.Note")
        ' If the account search was skipped or cancelled, these account fields copy whatever the
        ' contact already holds, which may be unset.
        mynewpost.UserProperties("AccountID").Value = mycontact.UserProperties("AccountID").Value
        mynewpost.UserProperties("ContactID").Value = mycontact.UserProperties("ContactID").Value
        mynewpost.UserProperties("Account Name").Value = mycontact.UserProperties("Account Name").Value
        mynewpost.UserProperties("Contact Name").Value = mycontact.FullName
        mynewpost.UserProperties("Account Manager").Value = mycontact.UserProperties("Account Manager").Value
        mynewpost.UserProperties("Team").Value = mycontact.UserProperties("Team").Value
        mynewpost.UserProperties("Alignment").Value = mycontact.UserProperties("Alignment").Value
        mynewpost.UserProperties("Type").Value = "Email (Received)"
        mynewpost.Subject = mycurrentitem.Subject
        mynewpost.HTMLBody = mycurrentitem.HTMLBody

        Dim reg As RegistryKey
        ' CreateSubKey opens the key or creates it, so the GetValue call below always has a key,
        ' and a missing value reads as "".
        reg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim OneDrivePath As String = ""
        OneDrivePath = CStr(reg.GetValue("OneDrivePath", ""))
        reg.Close()

        If OneDrivePath <> "" Then
            Dim safeitem As Object = CreateObject("SalesOutlookOMG.SafeMailItem")
            safeitem.Item = mycurrentitem
            ' Account, contact, subject, manager and entry ID are joined with hyphens, then
            ' characters not allowed in file names are replaced with spaces.
            Dim saveName As String = mynewpost.UserProperties("Account Name").Value & "-" & mynewpost.UserProperties("Contact Name").Value & "-" & safeitem.Subject & "-Received-" & mynewpost.UserProperties("Account Manager").Value & "-" & safeitem.EntryID
            saveName = Replace(saveName, ":", " ")
            saveName = Replace(saveName, "\", " ")
            saveName = Replace(saveName, "'", " ")
            saveName = Replace(saveName, ",", " ")
            saveName = Replace(saveName, ".", " ")
            saveName = Replace(saveName, "  ", " ")
            saveName = Replace(saveName, "?", " ")
            saveName = Replace(saveName, "&", " ")
            saveName = Replace(saveName, "*", " ")
            saveName = Replace(saveName, "/", " ")
            saveName = Replace(saveName, """", " ")
            saveName = Replace(saveName, "<", " ")
            saveName = Replace(saveName, ">", " ")
            saveName = Replace(saveName, "|", " ")
            ' Names of 200 characters or more are cut to their first 200 characters before ".eml"
            ' is added.
            If Len(saveName) >= 200 Then
                saveName = Mid(saveName, 1, 200)
            End If
            ' Clearing Err here means the check after SaveAs sees only an error raised by that
            ' save.
            Err.Clear()
            safeitem.SaveAs(OneDrivePath & "\" & saveName & ".eml", Redemption.rdoSaveAsType.olRFC822)
            ' The note records the saved file name in place of carrying the email as an
            ' attachment; a failed save embeds the email instead.
            If Err.Number <> 0 Then
                mynewpost.Attachments.Add(mycurrentitem, , Outlook.OlAttachmentType.olByValue)
            Else
                mynewpost.UserProperties("OneDriveAttachment").Value = saveName & ".eml"
            End If
            safeitem = Nothing
        Else
            Dim myattachments As Outlook.Attachments = mynewpost.Attachments
            myattachments.Add(mycurrentitem, , Outlook.OlAttachmentType.olByValue)
        End If
        mynewpost.Display()
        mycontact.Display()
        mycontact = Nothing
    End Sub

    Public Function GenerateID() As String
        Dim newId As Guid = Guid.NewGuid()
        ' Guid.ToString() gives the 36-character hyphenated form, so the ID is 38 characters
        ' including the braces.
        Return "{" + newId.ToString() + "}"
    End Function
    ''' <summary>
    ''' Takes a 256-character slice of the text near a sign-off or header marker and sets it as the
    ''' business address if it contains a comma.
    ''' </summary>
    Private Sub CheckContact(ByVal CheckItem As String, ByVal CheckContact As Outlook.ContactItem)
        Dim CheckArray As Array
        Dim mytext As Integer = InStr(CheckItem, "Regard")
        If mytext > 0 Then
            ' If "Regard" is at 500, the slice is characters 600 to 855. Mid returns "" when the
            ' start is past the end, so a short body gives no address.
            CheckItem = Mid(CheckItem, mytext + 100, 256)
        Else
            mytext = InStr(CheckItem, "Thank")
            If mytext > 0 Then
                CheckItem = Mid(CheckItem, mytext + 100, 256)
            Else
                mytext = InStr(CheckItem, "From:")
                If mytext > 0 Then
                    ' If "From:" is at 300, the slice is characters 44 to 299, ending just before
                    ' the marker. If it is at 100, Math.Max clamps the start to 1 and the slice
                    ' includes the marker.
                    CheckItem = Mid(CheckItem, Math.Max(1, mytext - 256), 256)
                Else
                    ' Without any marker, the slice is the 256 characters starting at Len-255, so
                    ' the final character is included.
                    CheckItem = Mid(CheckItem, Math.Max(1, Len(CheckItem) - 255), 256)
                End If
            End If
        End If
        CheckArray = Split(CheckItem, vbNewLine)
        ' Any comma at all counts as an address, and the whole slice is stored unsplit.
        If InStr(CheckItem, ",") > 0 Then
            CheckContact.BusinessAddress = CheckItem
        End If
    End Sub

    Private Sub TreeView1_DoubleClick(sender As Object, e As EventArgs) Handles TreeView1.DoubleClick
        On Error Resume Next
        ' A root node's FullPath is its text, so only children of root-level category nodes match
        ' a case. A top-level node has no Parent, and the resulting error is skipped.
        Select Case TreeView1.SelectedNode.Parent.FullPath
            Case "Notes"
                Dim mypost As Outlook.PostItem
                mypost = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                mypost.Display()
                mypost = Nothing
            Case "Opportunities"
                myform.Hide()
                Dim myopportunity As Outlook.PostItem
                myopportunity = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                myopportunity.Display()
                myopportunity = Nothing
            Case "Customer Service"
                myform.Hide()
                Dim mypost As Outlook.PostItem
                mypost = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                mypost.Display()
                mypost = Nothing
            Case "Sticky Notes"
                myform.Hide()
                Dim mypost As Outlook.NoteItem
                mypost = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                mypost.Display()
                mypost = Nothing
            Case "Contacts"
                myform.Hide()
                Dim mycontact As Outlook.ContactItem
                mycontact = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag, StoreID)
                mycontact.Display()
                mycontact = Nothing
            Case "Appointments"
                myform.Hide()
                Dim myappointment As Outlook.AppointmentItem
                ' Appointments and Tasks pass no store ID, so GetItemFromID looks them up without
                ' StoreID. Notes and Tasks also leave myform visible.
                myappointment = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag)
                myappointment.Display()
                myappointment = Nothing
            Case "Tasks"
                Dim mytask As Outlook.TaskItem
                mytask = Globals.ThisAddIn.Application.Session.GetItemFromID(TreeView1.SelectedNode.Tag)
                mytask.Display()
                mytask = Nothing
        End Select

    End Sub

#End Region


End Class
