' Handles the interactive parts of the sales form region in Outlook. Hovering a child node under
' the tree's "Notes" or "Customer Service" branch fills the shared popup form (myform) from the
' item whose entry ID is the node's Tag, and places it on the screen under the mouse; leaving the
' tree hides it again. The link labels open a matching contact or account post, and
' CreateNewContact builds a new contact and a filing note from the email selected in the active
' explorer. These members share the form's fields StoreID, FolderID, hostfolder, mycurrentitemid,
' MyCurrentContactID and MyCurrentAccountID. The nested factory registers the region for IPM.Note
' items.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class SalesOutlookFormRegion
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    Private Sub TreeView1_NodeMouseHover(sender As Object, e As TreeNodeMouseHoverEventArgs) _
 Handles TreeView1.NodeMouseHover

        ' Errors from any step below are ignored and execution carries on with the next statement,
        ' so a failed lookup or a missing user property leaves the popup partly filled rather than
        ' raising.
        On Error Resume Next
        Dim hti As TreeViewHitTestInfo
        Dim mynote As Outlook.PostItem
        '-------------------Find the node and if note show information-----------------------

        hti = TreeView1.HitTest(TreeView1.PointToClient(Cursor.Position))
        ' The case is chosen by the parent node's FullPath, so only direct children of a top-level
        ' "Notes" or "Customer Service" node open the popup; other nodes fall through and nothing
        ' happens.
        Select Case hti.Node.Parent.FullPath

            Case "Notes"
                ' The popup is hidden first so that it is moved and refilled out of sight, then
                ' shown again after the new item is loaded.
                myform.Hide()
                Dim myscreen As Screen
                Dim workingarea As Double
                Dim explorerwidth As Double
                Dim explorerleft As Double
                Dim displacement As Double
                Dim rightcoord As Double
                Dim formleft As Double

                myscreen = Screen.FromPoint(Windows.Forms.Control.MousePosition)
                ' This CenterScreen value is replaced by Manual further down, before the form is
                ' shown, so the explicit Left and Top values are the ones that take effect.
                myform.StartPosition = FormStartPosition.CenterScreen

                If Screen.AllScreens.Count > 1 Then
                End If
                workingarea = myscreen.WorkingArea.Width
                explorerwidth = Globals.ThisAddIn.Application.ActiveExplorer.Width
                explorerleft = Globals.ThisAddIn.Application.ActiveExplorer.Left
                ' A left edge beyond the primary screen's width is shifted back by that width, so
                ' a window on a monitor to the right is measured from zero. For example, with a
                ' 1920-wide primary screen, a left of 2020 becomes 100.
                If explorerleft > Screen.PrimaryScreen.Bounds.Width Then
                    explorerleft = explorerleft - Screen.PrimaryScreen.Bounds.Width
                End If
                ' The expression reduces to explorerleft, so rightcoord becomes the explorer's
                ' left edge plus its width less 292. A left of 100 and a width of 1200 give 1008.
                displacement = workingarea - (workingarea - explorerleft)
                rightcoord = displacement + explorerwidth - 292
                ' formleft is read before the form is recentered below, so the overlap test uses
                ' where the popup was on the previous hover.
                formleft = myform.Left

                Dim screen1 As Screen
                screen1 = Screen.FromControl(Me)
                myform.StartPosition = FormStartPosition.Manual
                ' Centres the popup on the screen under the mouse. With a screen at left 1920 and
                ' width 1920 and a 600-wide form, Left becomes 1920 + 960 - 300 = 2580.
                myform.Left = (myscreen.Bounds.Left + (myscreen.Bounds.Width / 2)) - (myform.Width / 2)
                myform.Top = (myscreen.Bounds.Top + (myscreen.Bounds.Height / 2)) - (myform.Height / 2)


                If formleft > Screen.PrimaryScreen.Bounds.Width Then
                    formleft = formleft - Screen.PrimaryScreen.Bounds.Width
                End If
                ' The popup is only moved aside when rightcoord falls within the form's horizontal
                ' span.
                If rightcoord >= formleft And rightcoord <= (formleft + myform.Width) Then

                    ' When rightcoord lies in the left half of the working area the popup moves a
                    ' third of the width to the left, otherwise to the right. With a 1920 working
                    ' area and rightcoord 1008, it moves right by 640.
                    If rightcoord < workingarea / 2 Then
                        myform.Left = myform.Left - (workingarea / 3)
                    Else : myform.Left = myform.Left + (workingarea / 3)
                    End If
                End If

                ' The node's Tag is used as the entry ID in the current store; the note's "Type"
                ' user property is the one CreateNewContact sets to "Email (Received)".
                mynote = Globals.ThisAddIn.Application.Session.GetItemFromID(hti.Node.Tag, StoreID)
                myform.ActivityDate.Text = mynote.ReceivedTime
                myform.NoteType.Text = mynote.UserProperties("Type").Value
                myform.NoteSubject.Text = mynote.Subject
                myform.WebBrowser1.DocumentText = mynote.HTMLBody
                myform.Refresh()

                myform.Show()
                ' The item is discarded only when no inspector shows it, so a note the user is
                ' editing keeps its changes.
                If Not ItemIsOpen(mynote) Then mynote.Close(Outlook.OlInspectorClose.olDiscard)
                mynote = Nothing

            Case "Customer Service"

                myform.Hide()
                Dim myscreen As Screen
                Dim workingarea As Double
                Dim explorerwidth As Double
                Dim explorerleft As Double
                Dim displacement As Double
                Dim rightcoord As Double
                Dim formleft As Double


                myscreen = Screen.FromPoint(Windows.Forms.Control.MousePosition)

                workingarea = myscreen.WorkingArea.Width
                explorerwidth = Globals.ThisAddIn.Application.ActiveExplorer.Width
                explorerleft = Globals.ThisAddIn.Application.ActiveExplorer.Left
                If explorerleft > Screen.PrimaryScreen.Bounds.Width Then
                    explorerleft = explorerleft - Screen.PrimaryScreen.Bounds.Width
                End If
                displacement = workingarea - (workingarea - explorerleft)
                rightcoord = displacement + explorerwidth - 292
                formleft = myform.Left

                ' A maximized explorer gets plain centring with no overlap shift; otherwise the
                ' same placement rules as the Notes branch apply.
                If Globals.ThisAddIn.Application.ActiveExplorer.WindowState = Outlook.OlWindowState.olMaximized Then
                    myform.Left = (myscreen.Bounds.Left + (myscreen.Bounds.Width / 2)) - (myform.Width / 2)
                    myform.Top = (myscreen.Bounds.Top + (myscreen.Bounds.Height / 2)) - (myform.Height / 2)
                Else : myform.StartPosition = FormStartPosition.Manual
                    myform.Left = (myscreen.Bounds.Left + (myscreen.Bounds.Width / 2)) - (myform.Width / 2)
                    myform.Top = (myscreen.Bounds.Top + (myscreen.Bounds.Height / 2)) - (myform.Height / 2)

                    If formleft > Screen.PrimaryScreen.Bounds.Width Then
                        formleft = formleft - Screen.PrimaryScreen.Bounds.Width
                    End If
                    If rightcoord >= formleft And rightcoord <= (formleft + myform.Width) Then

                        If rightcoord < workingarea / 2 Then
                            myform.Left = myform.Left - (workingarea / 3)
                        Else : myform.Left = myform.Left + (workingarea / 3)
                        End If
                    End If
                End If
                ' The popup shows the hovered inquiry and reads "Inquiry Type" instead of "Type".
                myitem = Globals.ThisAddIn.Application.Session.GetItemFromID(hti.Node.Tag, StoreID)
                myform.ActivityDate.Text = myitem.ReceivedTime
                myform.NoteType.Text = myitem.UserProperties("Inquiry Type").Value
                myform.NoteSubject.Text = myitem.Subject
                myform.WebBrowser1.DocumentText = myitem.HTMLBody
                myform.Refresh()

                ' Unlike the Notes branch, the popup is shown with the region as its owner.
                myform.Show(Me)
                If Not ItemIsOpen(myitem) Then myitem.Close(Outlook.OlInspectorClose.olDiscard)
                myitem = Nothing
        End Select


    End Sub


    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Lookup failures are ignored, so each failed search simply leaves myccontact as Nothing
        ' for the next test.
        On Error Resume Next
        Dim myccontact As Outlook.ContactItem = Nothing
        Dim mycontactlist As Outlook.Folder
        ' Single quotes inside the ID are doubled so the value stays inside the DASL string
        ' literal.
        Dim restrictclause As String = ("@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" = '" + Replace(mycurrentitemid, "'", "''") + "'")
        Dim restrictclause2 As String = ""

        hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        mycontactlist = hostfolder.Folders("Account Contacts")
        ' The first attempt treats mycurrentitemid as an entry ID; if the call fails, myccontact
        ' keeps its initial Nothing.
        myccontact = Globals.ThisAddIn.Application.Session.GetItemFromID(mycurrentitemid, StoreID)
        ' TypeName returns "Nothing" for an unset object variable, which is how each fallback
        ' checks whether the previous search found anything.
        If TypeName(myccontact) = "Nothing" Then
            ' The second attempt looks in the "Account Contacts" subfolder for a contact whose
            ' ContactID property equals MyCurrentContactID, the value LinkLabel3 copies from its
            ' label.
            restrictclause = ("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" + Replace(MyCurrentContactID, "'", "''") + "'")
            myccontact = mycontactlist.Items.Find(restrictclause)
        End If

        If TypeName(myccontact) = "Nothing" Then

            ' As a last resort, a partial match on FullName against the link text; Find returns
            ' only the first matching contact.
            myccontact = mycontactlist.Items.Find("[FullName] like '%" + Replace(LinkLabel1.Text, "'", "''") + "%'")
        End If

        If TypeName(myccontact) = "Nothing" Then
            ' If all three lookups fail, a new contact is built from the selected email instead of
            ' showing anything.
            CreateNewContact()

            Exit Sub
        Else : myccontact.Display()
            Exit Sub
        End If


    End Sub
    Public Function CreateNewContact()
        ' Every step runs under resume-next, so a missing folder, property or selection does not
        ' stop the function.
        On Error Resume Next
        Dim accountid As String = ""

        Dim restrictclause As String
        Dim contactfound As Object = Nothing
        Dim myccontact As Outlook.ContactItem = Nothing
        Dim newccontact As Outlook.ContactItem = Nothing
        Dim mycontactlist As Outlook.MAPIFolder
        Dim newnote As Outlook.PostItem = Nothing
        Dim myaccountfolder As Outlook.MAPIFolder

        myaccountfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

        ' The new contact uses the custom message class and is created in the account folder's
        ' "Account Contacts" subfolder; it is displayed later, not saved here.
        newccontact = myaccountfolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")


        Dim thedefaultexplorer As Outlook.Explorer
        thedefaultexplorer = Globals.ThisAddIn.Application.ActiveExplorer

        ' The first item of the active explorer's selection is assumed to be the email to file;
        ' every later step reads from it.
        Dim myemailitem As Outlook.MailItem = thedefaultexplorer.Selection.Item(1)
        Dim mypostitem As Outlook.PostItem = Nothing

        myemail = myemailitem.SenderEmailAddress
        newccontact.Email1Address = myemailitem.SenderEmailAddress
        newccontact.FullName = myemailitem.SenderName
        Dim atlocation As Integer = 0
        Dim lastdot As Integer = 0
        atlocation = InStr(myemail, "@")
        lastdot = InStr(Mid(myemail, atlocation, Len(myemail) - atlocation), ".") + atlocation
        ' Continuing the example, Mid(myemail, 4, 9 - 3 - 2) gives "acme" as the company name.
        newccontact.CompanyName = Mid(myemail, atlocation + 1, lastdot - atlocation - 2)
        newccontact.UserProperties("Account Name").Value = newccontact.CompanyName

        ' The plain-text body is split into lines so each anchored pattern is tested against one
        ' line at a time.
        Dim bodyparagraphs() As String = Split(myemailitem.Body, vbCrLf)


        'I have built the regex to find addresses with apartment numbers
        '^ (?# beginning of line or sentence)
        '(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)
        '\s+(?<Street>.+?) (?# at least one space followed by any char at least once)
        '\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)
        '$ (?# end of line or sentence)
        Dim streetaddresspattern As String = "^ (?# beginning of line or sentence)" &
            "(?<StreetNumber>\d+(?:\s[a-zA-Z]+\d+)?) (?# digits then optional space, letters and digits)" &
            "\s+(?<Street>.+?) (?# at least one space followed by any char at least once)" &
            "\s*(?<Address2>(?:Apt|Ste|Unit).+)? (?# optional spaces, Apt/Ste/etc. and at least one char)" &
            "$ (?# end of line or sentence)"

        ' Matches an optional country code, then a 3-digit area code with optional brackets, then
        ' 3 and 4 digits separated by space, dot or hyphen. "Call 555-123-4567" matches "
        ' 555-123-4567", and the leading space is kept because it sits inside the match.
        Dim phonenumberpattern As String = "((?:\s|^)(?:\+\d{1,3}\s?)?1?\-?\.?\s?\(?\d{3}\)?[\s.-]?\d{3}[\s.-]?\d{4})(?:\b)"
        Dim currentparagraph As String = ""
        ' IgnorePatternWhitespace makes the regex engine skip the literal spaces and the (?# )
        ' comments in the pattern.
        Dim streetaddressregex As Regex = New Regex(streetaddresspattern, RegexOptions.IgnorePatternWhitespace)
        Dim phonenumberregex As Regex = New Regex(phonenumberpattern, RegexOptions.IgnorePatternWhitespace)

        ' Every line is tested, so when several lines match, the last matching line sets the
        ' address or phone.
        For Each currentparagraph In bodyparagraphs

            Dim addressmatch As Match = streetaddressregex.Match(currentparagraph)
            Dim phonenumbermatch As Match = phonenumberregex.Match(currentparagraph)

            If addressmatch.Success Then
                ' The whole matched line is stored. For "123 Main St Apt 4", the lazy Street group
                ' stops where "Apt 4" can fill Address2, and the full text becomes the business
                ' address.
                newccontact.BusinessAddress = addressmatch.ToString()
            End If

            If phonenumbermatch.Success Then
                newccontact.BusinessTelephoneNumber = phonenumbermatch.ToString()
            End If

        Next

        Dim answer As Integer = MsgBox("Would you like to Search For an Account? ", vbYesNo, "SalesOutlook")

        If answer = vbYes Then

            restrictclause = ("@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Mid(myemail, atlocation, lastdot - atlocation) & "%'")
            Dim lapp As Object
            ' The search dialog is a late-bound COM object, so its members are resolved only at
            ' run time.
            lapp = CreateObject("ContactList.List")

            lapp.storeid = StoreID
            lapp.folderid = FolderID
            myccontact = myaccountfolder.Folders("Account Contacts").Items.Find(restrictclause)
            If myccontact Is Nothing Then
                ' If no contact matches the domain, the account folder is searched for a post
                ' whose Account Name equals the stem, "acme" in the example.
                restrictclause = "[Account Name] = '" + Mid(myemail, atlocation + 1, lastdot - atlocation - 2) + "'"
                mypostitem = myaccountfolder.Items.Find(restrictclause)
                If mypostitem Is Nothing Then
                    ' When neither a contact nor an account post matches, CheckContact is handed
                    ' the new contact before the dialog opens.
                    CheckContact(mybody, newccontact)
                Else
                    lapp.restrictclause = ("[Account Name] = '" + Mid(myemail, atlocation + 1, lastdot - atlocation - 2) + "'")

                End If
                mypostitem = Nothing
            Else
                ' A matching contact narrows the dialog to accounts bearing that contact's company
                ' name.
                lapp.restrictclause = "[Account Name] = '" + Replace(myccontact.CompanyName, "'", "''") + "'"

            End If

            lapp.searchany("Search Accounts", "Account List")
            Dim data1(1, 1) As Object


            ' The chosen row comes back in slist; column 0 holds the name and column 7 the entry
            ' ID of the account post.
            If (Not lapp.DialogCancel) Then
                data1 = lapp.slist


                If data1(0, 0) = "" Then
                    MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
                    ' Leaving here skips the ID, the display and the note, so the new contact is
                    ' never shown.
                    Exit Function
                End If


                Dim accountEntryID = data1(0, 7)
                Dim newup As Outlook.PostItem
                Dim newnote1 As Outlook.PostItem
                newup = Globals.ThisAddIn.Application.Session.GetItemFromID(accountEntryID, myaccountfolder.StoreID)
                ' The account's identifying and ownership fields are copied onto the contact; the
                ' note below copies them from the contact.
                newccontact.UserProperties.Find("Account Name").Value = newup.UserProperties("Account Name").Value
                newccontact.UserProperties.Find("AccountID").Value = newup.UserProperties("AccountID").Value
                newccontact.UserProperties.Find("Inquiry Name").Value = newup.Subject
                newccontact.UserProperties.Find("Inquiry ID").Value = newup.UserProperties("Inquiry ID").Value
                newccontact.UserProperties.Find("Account Manager").Value = newup.UserProperties("Account Manager").Value
                newccontact.UserProperties.Find("Team").Value = newup.UserProperties("Team").Value
                newccontact.UserProperties.Find("Alignment").Value = newup.UserProperties("Alignment").Value
                newccontact.CompanyName = newup.UserProperties("Account Name").Value

                ' Account phone and address are used only where parsing the email left the
                ' contact's field empty.
                If newccontact.BusinessTelephoneNumber = "" Then
                    newccontact.BusinessTelephoneNumber = newup.UserProperties("AccountPhone").Value
                End If
                If newccontact.BusinessAddress = "" Then
                    newccontact.BusinessAddressStreet = newup.UserProperties("AccountAddress1").Value
                    newccontact.BusinessAddressCity = newup.UserProperties("AccountCity").Value
                    newccontact.BusinessAddressState = newup.UserProperties("AccountState").Value
                    newccontact.BusinessAddressPostalCode = newup.UserProperties("Accountzip").Value
                    newccontact.BusinessAddressCountry = newup.UserProperties("AccountCountry").Value
                End If


            End If
        Else
        End If

        Dim myid As String
        ' The contact gets a ContactID whether or not an account was picked; the note below and
        ' LinkLabel1's second lookup rely on this ID.
        myid = GenerateID()

        newccontact.UserProperties("ContactID").Value = myid

        newccontact.Display()
        ' The note goes into the account folder's "Notes" subfolder, the same branch the tree
        ' popup reads from.
        newnote = myaccountfolder.Folders("Notes").Items.Add("IPM.Post.Note")


        newnote.UserProperties("AccountID").Value = (newccontact.UserProperties("AccountID").Value)
        newnote.UserProperties("ContactID").Value = (newccontact.UserProperties("ContactID").Value)
        newnote.UserProperties("Account Name").Value = (newccontact.UserProperties("Account Name").Value)
        newnote.UserProperties("Contact Name").Value = newccontact.FullName
        newnote.UserProperties("Account Manager").Value = (newccontact.UserProperties("Account Manager").Value)
        newnote.UserProperties("Team").Value = (newccontact.UserProperties("Team").Value)
        newnote.UserProperties("Alignment").Value = (newccontact.UserProperties("Alignment").Value)

        ' This "Type" value is what the Notes hover popup shows for the note.
        newnote.UserProperties("Type").Value = "Email (Received)"

        newnote.Subject = myemailitem.Subject
        newnote.HTMLBody = myemailitem.HTMLBody
        Dim registryKey As Microsoft.Win32.RegistryKey
        registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim onedrivepath As String = ""


        ' The save folder comes from a per-user registry value; an empty value means the email is
        ' attached to the note instead.
        onedrivepath = registryKey.GetValue("OneDrivePath", "")
        registryKey.Close()
        If onedrivepath <> "" Then
            Dim tmpSafeMailItem = CreateObject("SalesOutlookOMG.SafeMailItem")
            tmpSafeMailItem.Item = myemailitem
            ' The file name joins account, contact, subject, the word "Received", manager and
            ' entry ID, so each received email gets its own name.
            Dim myemailfilename As String = newnote.UserProperties("Account Name").Value & "-" & newnote.UserProperties("Contact Name").Value & "-" & tmpSafeMailItem.Subject & "-Received-" & newnote.UserProperties("Account Manager").Value & "-" & tmpSafeMailItem.EntryID
            myemailfilename = Replace(myemailfilename, ":", " ")
            myemailfilename = Replace(myemailfilename, "\", " ")
            myemailfilename = Replace(myemailfilename, "/", " ")
            myemailfilename = Replace(myemailfilename, """", " ")
            myemailfilename = Replace(myemailfilename, "<", " ")
            myemailfilename = Replace(myemailfilename, ">", " ")
            myemailfilename = Replace(myemailfilename, "|", " ")
            myemailfilename = Replace(myemailfilename, "'", " ")
            myemailfilename = Replace(myemailfilename, ",", " ")
            myemailfilename = Replace(myemailfilename, ".", " ")
            ' Double spaces are collapsed once at this point in the sequence, so replacements made
            ' after this line can leave new double spaces.
            myemailfilename = Replace(myemailfilename, "  ", " ")
            myemailfilename = Replace(myemailfilename, "?", " ")
            myemailfilename = Replace(myemailfilename, "&", " ")
            myemailfilename = Replace(myemailfilename, "*", " ")
            ' Names of 200 characters or more are cut to the first 200 before ".eml" is appended.
            If Len(myemailfilename) >= 200 Then
                myemailfilename = Mid(myemailfilename, 1, 200)
            End If
            ' The error state is cleared so the check below reflects only the SaveAs call.
            Err.Clear()
            tmpSafeMailItem.SaveAs(onedrivepath + "\" + myemailfilename + ".eml", Redemption.rdoSaveAsType.olRFC822)
            ' Only the file name is stored on the note; the folder comes from the registry value.
            ' A failed save embeds the email in the note instead.
            If Err.Number <> 0 Then
                newnote.Attachments.Add(myemailitem, , Outlook.OlAttachmentType.olByValue)
            Else
                newnote.UserProperties("OneDriveAttachment").Value = myemailfilename + ".eml"
            End If

            tmpSafeMailItem = Nothing
        Else

            Dim myfileattachment As Outlook.Attachments = newnote.Attachments
            ' The email is embedded by value, so the note keeps its own copy.
            myfileattachment.Add(myemailitem, , Outlook.OlAttachmentType.olByValue)
        End If
        newnote.Display()
        ' Displaying the contact again after the note brings it back in front of the note window.
        newccontact.Display()
        newccontact = Nothing
    End Function
    Private Sub LinkLabel3_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel3.LinkClicked

        hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        Dim mypostitem As Outlook.PostItem = Nothing

        ' The IDs shown in the labels become the current IDs, which LinkLabel1 also uses for its
        ' ContactID lookup.
        MyCurrentAccountID = CurrentAID.Text
        MyCurrentContactID = CurrentCID.Text
        Dim restrictclause As String = ""

        restrictclause = ("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" = '" + Replace(MyCurrentAccountID, "'", "''") + "'")
        ' Find returns the first post in the host folder whose AccountID matches; when none is
        ' found, nothing opens.
        mypostitem = hostfolder.Items.Find(restrictclause)
        If mypostitem IsNot Nothing Then mypostitem.Display()
        mypostitem = Nothing
    End Sub
    Private Sub TreeView1_MouseLeave(sender As Object, e As EventArgs) Handles TreeView1.MouseLeave

        ' Pairs with the hover handler: the popup is only visible while the mouse is over the
        ' tree.
        myform.Hide()
    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub SalesOutlookFormRegion_ClientSizeChanged(sender As Object, e As EventArgs) Handles MyBase.ClientSizeChanged
        ' Reflow makes Outlook lay out the region again for the new client size.
        Me.OutlookFormRegion.Reflow()

    End Sub
    Private Sub Label10_Click(sender As Object, e As EventArgs) Handles Label10.Click

    End Sub

    Private Sub Label11_Click(sender As Object, e As EventArgs) Handles Label11.Click

    End Sub

    <Microsoft.Office.Tools.Outlook.FormRegionMessageClass("IPM.Note")>
    <Microsoft.Office.Tools.Outlook.FormRegionName("SalesOutlook Ribbon.SalesOutlookFormRegion")>
    Partial Public Class SalesOutlookFormRegionFactory

        ''' <summary>
        ''' Outlook raises this before a region instance is created, letting a handler decide on
        ''' that instance.
        ''' </summary>
        Public Event FormRegionInitializing As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventHandler Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.FormRegionInitializing

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            ' The manifest is built once per factory and then filled by the region's
            ' InitializeManifest; the Manifest property returns the same object.
            _Manifest = Globals.Factory.CreateFormRegionManifest()
            SalesOutlookFormRegion.InitializeManifest(_Manifest, Globals.Factory)
        End Sub

        Public ReadOnly Property Manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Manifest
            Get
                Return _Manifest
            End Get
        End Property

    End Class

    ' True when an inspector shows the item: it is then the item the user has open, and closing
    ' it would shut that editor and drop its edits.
    Private Function ItemIsOpen(item As Object) As Boolean
        ' Each open inspector's current item is compared by EntryID, and the first match returns
        ' True; the late-bound Object lets any item type be compared.
        For Each openInspector As Object In Globals.ThisAddIn.Application.Inspectors
            If openInspector.CurrentItem.EntryID = item.EntryID Then Return True
        Next
        Return False
    End Function

End Class
