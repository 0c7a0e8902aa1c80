' Turns the first selected Outlook mail into a new custom account contact and a linked note post,
' and holds a few form event handlers. The contact is filled from the sender, from lines of the
' mail body that match address and phone patterns, and from an account item found by the sender's
' domain. It then gets a fresh braced GUID from GenerateID. The note copies the contact's account
' fields and either records the name of an .eml copy saved to a folder path read from the
' registry, or carries the mail as an attachment.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Text.RegularExpressions

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

#Region "Properties"

#End Region
#Region "Methods"
#Region "Email"
    ''' <summary>
    ''' With On Error Resume Next any failing statement is skipped, so a missing folder, property or
    ''' sender address leaves later steps working on Nothing or empty values instead of stopping.
    ''' </summary>
    Function CreateNewContactOLD()
        On Error Resume Next
        ' Only a mail item as the first selection goes on; the same item is read again into myitem
        ' below.
        If TypeOf Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1) IsNot Outlook.MailItem Then Exit Function

        'Creates a New Account Item
        Dim myNameSpace As Outlook.NameSpace
        Dim myFolder As Outlook.MAPIFolder
        Dim mycontact As Outlook.ContactItem = Nothing
        Dim mysearch As Outlook.ContactItem = Nothing
        Dim newActivity As Outlook.PostItem = Nothing

        Dim myitem As Outlook.MailItem
        Dim mysplit() As String
        Dim myvariant As Outlook.PostItem

        Dim cid As String

        myNameSpace = Globals.ThisAddIn.Application.Session

        ' The folder from FolderID and StoreID is used three ways below: its "Account Contacts"
        ' subfolder, its "Notes" subfolder and its own items.
        myFolder = myNameSpace.GetFolderFromID(FolderID, StoreID)
        ' Created with the custom message class so that the UserProperties set below, such as
        ' "Account Name" and "ContactID", exist on the item.
        mycontact = myFolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")

        myitem = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)

        myvariant = Nothing
        myemail = myitem.SenderEmailAddress

        mycontact.Email1Address = myitem.SenderEmailAddress
        mycontact.FullName = myitem.SenderName


        Dim start As Integer = 0
        Dim finish As Integer = 0

        start = InStr(myemail, "@")
        finish = InStr(Mid(myemail, start, Len(myemail) - start), ".") + start


        mycontact.CompanyName = Mid(myemail, start + 1, finish - start - 2)

        'this will be the field to test for similar addresses
        mycontact.UserProperties("Account Name").Value = mycontact.CompanyName


        ' The address pattern is anchored with ^ and $, so a whole body line must match it, not
        ' part of one.
        mysplit = Split((myitem.Body), vbCrLf)
        ' With IgnorePatternWhitespace the literal spaces are ignored and the (?# …) groups are
        ' comments, so a line such as "123 Main St" matches as number plus street.
        Dim streetAddressRegex As String = "^ (?# beginning of line or sentence)(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)\s+(?<Street>.+?) (?# at least one space followed by any char at least once)\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)$ (?# end of line or sentence)"
        Dim phoneRegex As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"

        Dim tempitem As String = ""
        Dim streetAddress As Regex = New Regex(streetAddressRegex, RegexOptions.IgnorePatternWhitespace)
        Dim phonenumber As Regex = New Regex(phoneRegex, RegexOptions.IgnorePatternWhitespace)

        ' A later matching line overwrites an earlier one, so the last address line and the last
        ' phone number in the body are kept.
        For Each tempitem In mysplit
            Dim mymatch1 As Match = streetAddress.Match(tempitem)
            Dim mymatchforvalidation As Match = phonenumber.Match(tempitem)
            If mymatch1.Success Then
                mycontact.BusinessAddress = mymatch1.ToString
            End If

            If mymatchforvalidation.Success Then
                mycontact.BusinessTelephoneNumber = mymatchforvalidation.ToString

            End If

        Next

        Dim mystr As String
        ' The DASL filter looks for a named MAPI property containing the "@domain." slice, e.g.
        ' '%@acme.%'; single quotes are doubled so the value cannot break the filter string.
        mystr = "@SQL=""" + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" + """ Like '%" + Replace(Mid(myemail, start, finish - start), "'", "''") + "%'"

        mysearch = myFolder.Folders("Account Contacts").Items.Find(mystr)
        If mysearch Is Nothing Then
            ' The fallback is an exact match on the "Account Name" field of the folder's own
            ' items, using the bare domain such as 'acme'.
            myvariant = myFolder.Items.Find("[Account Name] = '" + Replace(Mid(myemail, start + 1, finish - start - 2), "'", "''") + "'")
            If myvariant Is Nothing Then

                ' Reached only when both the domain search and the account name search found
                ' nothing.
                CheckContact(mybody, mycontact)

            End If

        Else

            ' An existing contact with the same domain was found, so its AccountID selects the
            ' account item.
            myvariant = myFolder.Items.Find("[AccountID]='" & Replace(mysearch.UserProperties("AccountID").Value, "'", "''") & "'")
        End If

        ' With no account item, the contact keeps only the sender and body data.
        If myvariant Is Nothing Then
        Else

            mycontact.UserProperties.Find("Account Name").Value = myvariant.UserProperties("Account Name").Value
            mycontact.UserProperties.Find("AccountID").Value = myvariant.UserProperties("AccountID").Value
            mycontact.UserProperties.Find("Inquiry Name").Value = myvariant.Subject
            mycontact.UserProperties.Find("Inquiry ID").Value = myvariant.UserProperties("Inquiry ID").Value
            mycontact.UserProperties.Find("Account Manager").Value = myvariant.UserProperties("Account Manager").Value
            mycontact.UserProperties.Find("Team").Value = myvariant.UserProperties("Team").Value
            mycontact.UserProperties.Find("Alignment").Value = myvariant.UserProperties("Alignment").Value

            mycontact.CompanyName = myvariant.UserProperties("Account Name").Value

            ' Data from the body wins; the account's phone fills the field only when no number was
            ' matched.
            If String.IsNullOrEmpty(mycontact.BusinessTelephoneNumber) Then
                mycontact.BusinessTelephoneNumber = myvariant.UserProperties("AccountPhone").Value
            End If

            ' In the same way, the account's structured address is used only when no body line
            ' matched the address pattern.
            If String.IsNullOrEmpty(mycontact.BusinessAddress) Then
                mycontact.BusinessAddressStreet = myvariant.UserProperties("AccountAddress1").Value
                mycontact.BusinessAddressCity = myvariant.UserProperties("AccountCity").Value
                mycontact.BusinessAddressState = myvariant.UserProperties("AccountState").Value
                mycontact.BusinessAddressPostalCode = myvariant.UserProperties("Accountzip").Value
                mycontact.BusinessAddressCountry = myvariant.UserProperties("AccountCountry").Value

            End If


        End If


        cid = GenerateID()

        mycontact.UserProperties("ContactID").Value = cid

        mycontact.Display()


        newActivity = myFolder.Folders("Notes").Items.Add("IPM.Post.Note")

        ' The note carries the same AccountID and ContactID as the contact, so the two items can
        ' be related by these values.
        newActivity.UserProperties("AccountID").Value = mycontact.UserProperties("AccountID").Value
        newActivity.UserProperties("ContactID").Value = mycontact.UserProperties("ContactID").Value

        newActivity.UserProperties("Account Name").Value = mycontact.UserProperties("Account Name").Value
        newActivity.UserProperties("Contact Name").Value = mycontact.FullName

        newActivity.UserProperties("Account Manager").Value = mycontact.UserProperties("Account Manager").Value
        newActivity.UserProperties("Team").Value = mycontact.UserProperties("Team").Value
        newActivity.UserProperties("Alignment").Value = mycontact.UserProperties("Alignment").Value
        newActivity.UserProperties("Type").Value = "Email (Received)"

        newActivity.Subject = myitem.Subject

        newActivity.HTMLBody = myitem.HTMLBody

        ' CreateSubKey opens the key or creates it if it is missing; GetValue returns "" when
        ' OneDrivePath is absent, and that selects the plain attachment branch.
        Dim _getkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim _onedrivepath As String = ""
        _onedrivepath = _getkey.GetValue("OneDrivePath", "")
        _getkey.Close()
        If _onedrivepath <> "" Then
            Dim _saferecord As Object = CreateObject("JalviLinOMG.SafeMailItem")
            _saferecord.Item = myitem
            ' The name is built as account-contact-subject-Received-manager-EntryID, with the
            ' subject and EntryID read through the COM wrapper object.
            Dim _filename As String = (newActivity.UserProperties("Account Name").Value & "-" & newActivity.UserProperties("Contact Name").Value & "-" & _saferecord.Subject & "-Received-" & newActivity.UserProperties("Account Manager").Value & "-" & _saferecord.EntryID)
            ' Path-reserved characters and punctuation are turned into spaces so that the name is
            ' a valid single file name.
            _filename = Replace(_filename, ":", " ")
            _filename = Replace(_filename, "\", " ")
            _filename = Replace(_filename, "/", " ")
            _filename = Replace(_filename, """", " ")
            _filename = Replace(_filename, "|", " ")
            _filename = Replace(_filename, "<", " ")
            _filename = Replace(_filename, ">", " ")
            _filename = Replace(_filename, "'", " ")
            _filename = Replace(_filename, ",", " ")
            _filename = Replace(_filename, ".", " ")
            ' This is one pass, and it runs before "?", "&" and "*" are replaced, so spaces made
            ' by those later replacements stay as they are.
            _filename = Replace(_filename, "  ", " ")
            _filename = Replace(_filename, "?", " ")
            _filename = Replace(_filename, "&", " ")
            _filename = Replace(_filename, "*", " ")
            ' The name is cut to 200 characters before ".eml" and the folder path are added.
            If Len(_filename) >= 200 Then
                _filename = Mid(_filename, 1, 200)
            End If
            _saferecord.SaveAs(_onedrivepath & "\" & _filename & ".eml", Redemption.rdoSaveAsType.olRFC822)
            ' Success is judged only by the file being there afterwards; otherwise the mail is
            ' attached to the note instead.
            If System.IO.File.Exists(_onedrivepath & "\" & _filename & ".eml") Then
                newActivity.UserProperties("OneDriveAttachment").Value = _filename & ".eml"
            Else
                newActivity.Attachments.Add(myitem, , Outlook.OlAttachmentType.olByValue)
            End If
            _saferecord = Nothing
        Else
            'Add Attachment
            Dim oAttachments As Outlook.Attachments = newActivity.Attachments
            oAttachments.Add(myitem, , Outlook.OlAttachmentType.olByValue)
        End If

        newActivity.Display()
        mycontact.Display()

        mycontact = Nothing

    End Function
    ''' <summary>
    ''' Returns a new random GUID in its default hyphenated form wrapped in braces, 38 characters in
    ''' all, which is used as the ContactID.
    ''' </summary>
    Function GenerateID() As String
        Dim myguid As New Guid


        myguid = Guid.NewGuid()
        Return "{" & myguid.ToString & "}"



    End Function
    ''' <summary>
    ''' These handlers are wired to layout events but have no body.
    ''' </summary>
    Private Sub SplitContainer1_RegionChanged(sender As Object, e As EventArgs) Handles SplitContainer1.RegionChanged

    End Sub

    Private Sub SplitContainer1_Resize(sender As Object, e As EventArgs) Handles SplitContainer1.Resize

    End Sub

    Private Sub SplitContainer1_SizeChanged(sender As Object, e As EventArgs) Handles SplitContainer1.SizeChanged

    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved

    End Sub

    Private Sub MyUserControl_AutoSizeChanged(sender As Object, e As EventArgs) Handles Me.AutoSizeChanged

    End Sub
    Private Sub MyUserControl_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Dim _screensize As Screen
        _screensize = Screen.FromControl(Me)

    End Sub

    ''' <summary>
    ''' Despite its name, this is wired to SplitContainer1.Paint, not to Panel1.
    ''' </summary>
    Private Sub SplitContainer1_Panel1_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer1.Paint

    End Sub

    Private Sub PictureBox1_MouseHover(sender As Object, e As EventArgs) Handles PictureBox1.MouseHover
        ' A Static local is created once for each control instance, so every hover reuses the same
        ' ToolTip instead of making a new one.
        Static SToolTip As New ToolTip
        SToolTip.Show("Save Settings", PictureBox1)
    End Sub

#End Region
#End Region
End Class
