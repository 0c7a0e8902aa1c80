' Two click handlers on the toolbar control each open a new Outlook post, filled in from a record
' that matches the current opportunity, contact or account ID. Each handler uses the most specific
' ID that is not empty. It looks that ID up in the root folder named by FolderID and StoreID, or
' in that folder's "Account Contacts" or "Opportunities" subfolder. When a record is found, one
' handler builds an opportunity post, plus a note post holding the email when the selection is an
' email. The other handler builds a customer service post from the selected mail. Both depend on
' the ID fields and FolderID/StoreID being set on the class before the click.
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Nothing is created when all three IDs are empty or when the lookup finds no item.
    ''' </summary>
    Private Sub PictureBox4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Opp.Click
        ' Any statement that throws is skipped and the next one runs. For example, a user property
        ' missing on the found record leaves that field unset while the rest of the post is still
        ' filled.
        On Error Resume Next

        Dim MyCurrentIDNumber As String = ""
        Dim MyCurrentIDObject As Object = Nothing
        Dim MyCurrentDefaultItem As Outlook.PostItem = Nothing
        ' Used only when the selected item is an email.
        Dim MyCurrentDefaultItem2 As Outlook.PostItem = Nothing
        Dim MyCurrentType As String = ""
        Dim myNameSpace As Outlook.NameSpace = Globals.ThisAddIn.Application.Session
        ' Account profiles are searched directly in this folder. Contacts, opportunities, notes
        ' and customer service posts live in named subfolders of it.
        Dim myFolder As Outlook.MAPIFolder = myNameSpace.GetFolderFromID(FolderID, StoreID)
        ' Declared as Object so Subject, MessageClass and HTMLBody are resolved at run time for
        ' whatever item type is selected. Selection.Item is 1-based, so this is the first selected
        ' item.
        Dim MySelectedObject As Object = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)

        'Get Most relevant ID Field
        If MyCurrentOpptID <> "" Then
            ' The priority is opportunity, then contact, then account. For example, with OpptID
            ' empty, ContactID "C12" and AccountID "A5", the lookup searches "Account Contacts"
            ' for "C12". If all three are empty, MyCurrentType stays "" and no Find below runs.
            MyCurrentIDNumber = MyCurrentOpptID
            MyCurrentType = "Opportunities"
        Else
            If MyCurrentContactID <> "" Then
                MyCurrentIDNumber = MyCurrentContactID
                MyCurrentType = "Account Contacts"
            Else
                If MyCurrentAccountID <> "" Then
                    MyCurrentIDNumber = MyCurrentAccountID
                    MyCurrentType = "Account Profiles"
                End If
            End If
        End If

        'Find Item 
        If MyCurrentType = "Account Profiles" Then
            ' Find takes a restriction string with the ID placed between single quotes. It returns
            ' the first matching item, or Nothing if none matches.
            MyCurrentIDObject = myFolder.Items.Find("[AccountID] = '" & MyCurrentIDNumber & "'")
        Else
            If MyCurrentType = "Account Contacts" Then
                MyCurrentIDObject = myFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & MyCurrentIDNumber & "'")
            Else
                If MyCurrentType = "Opportunities" Then
                    MyCurrentIDObject = myFolder.Folders("Opportunities").Items.Find("[OppID] = '" & MyCurrentIDNumber & "'")
                End If
            End If
        End If


        ' TypeName returns "Nothing" when no item was found, so this test skips building any post
        ' for a missing record.
        If (TypeName(MyCurrentIDObject) <> "Nothing") Then

            'BUILD OPPORTUNITY POST
            MyCurrentDefaultItem = myFolder.Folders("Opportunities").Items.Add("IPM.Post.Opportunity")
            'General Properties
            MyCurrentDefaultItem.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            ' The IDs are copied as they stand. A post made from a contact record therefore keeps
            ' OppID empty.
            MyCurrentDefaultItem.UserProperties.Item("ContactID").Value = MyCurrentContactID
            MyCurrentDefaultItem.UserProperties.Item("OppID").Value = MyCurrentOpptID
            'Read Only Properties
            MyCurrentDefaultItem.UserProperties.Item("Opportunity Name").Value = MySelectedObject.Subject
            ' These are late-bound reads of the found record's own user properties.
            MyCurrentDefaultItem.UserProperties.Item("Account Manager").Value = MyCurrentIDObject.userproperties("Account Manager").value
            MyCurrentDefaultItem.UserProperties.Item("Team").Value = MyCurrentIDObject.userproperties("Team").value
            MyCurrentDefaultItem.UserProperties.Item("Alignment").Value = MyCurrentIDObject.userproperties("Alignment").value
            ' The three NS IDs come from the found record, not from the current ID fields.
            MyCurrentDefaultItem.UserProperties.Item("NSAccountID").Value = MyCurrentIDObject.UserProperties("NSAccountID").Value
            MyCurrentDefaultItem.UserProperties.Item("NSContactID").Value = MyCurrentIDObject.UserProperties("NSContactID").Value
            MyCurrentDefaultItem.UserProperties.Item("NSOppID").Value = MyCurrentIDObject.UserProperties("NSOppID").Value

            'Build the Account Name and Contact from the ContactItem Type. 
            If MyCurrentType = "Account Contacts" Then
                Dim foundContact As Outlook.ContactItem = Nothing
                ' TryCast yields Nothing when the found item is not a ContactItem. The reads below
                ' then fail and are skipped.
                foundContact = TryCast(MyCurrentIDObject, Outlook.ContactItem)
                MyCurrentDefaultItem.UserProperties.Item("Account Name").Value = foundContact.CompanyName
                MyCurrentDefaultItem.UserProperties.Item("Contact Name").Value = foundContact.FullName
                ' Contact1 is filled only when the record is a contact.
                MyCurrentDefaultItem.UserProperties.Item("Contact1").Value = foundContact.FullName
                foundContact = Nothing
            Else
                ' For account and opportunity records, both names are taken from the record's user
                ' properties.
                MyCurrentDefaultItem.UserProperties.Item("Account Name").Value = MyCurrentIDObject.userproperties("Account Name").value
                MyCurrentDefaultItem.UserProperties.Item("Contact Name").Value = MyCurrentIDObject.userproperties("Contact Name").value
            End If

            'BUILD NOTE POST IF EMAIL
            If MySelectedObject IsNot Nothing AndAlso MySelectedObject.MessageClass = "IPM.Note" Then
                ' The note is built only when the selection's MessageClass is exactly "IPM.Note".
                ' It copies the names from the opportunity post, so it must come after those names
                ' are set above.
                MyCurrentDefaultItem2 = myFolder.Folders("Notes").Items.Add("IPM.Post.Note")
                MyCurrentDefaultItem2.UserProperties.Item("Account Name").Value = MyCurrentDefaultItem.UserProperties.Item("Account Name").Value
                MyCurrentDefaultItem2.UserProperties.Item("Contact Name").Value = MyCurrentDefaultItem.UserProperties.Item("Contact Name").Value
                MyCurrentDefaultItem2.UserProperties.Item("AccountID").Value = MyCurrentAccountID
                MyCurrentDefaultItem2.UserProperties.Item("ContactID").Value = MyCurrentContactID
                MyCurrentDefaultItem2.UserProperties.Item("NSAccountID").Value = MyCurrentIDObject.UserProperties("NSAccountID").Value
                MyCurrentDefaultItem2.UserProperties.Item("NSContactID").Value = MyCurrentIDObject.UserProperties("NSContactID").Value
                MyCurrentDefaultItem2.UserProperties.Item("NSOppID").Value = MyCurrentIDObject.UserProperties("NSOppID").Value
                ' The note reuses the email subject as its opportunity name, matching the
                ' opportunity post.
                MyCurrentDefaultItem2.UserProperties.Item("Opportunity Name").Value = MySelectedObject.Subject
                MyCurrentDefaultItem2.UserProperties.Item("Account Manager").Value = MyCurrentIDObject.userproperties("Account Manager").value
                MyCurrentDefaultItem2.UserProperties.Item("Team").Value = MyCurrentIDObject.userproperties("Team").value
                MyCurrentDefaultItem2.UserProperties.Item("Alignment").Value = MyCurrentIDObject.userproperties("Alignment").value
                ' Now records the time of the click, not the time the email arrived.
                MyCurrentDefaultItem2.UserProperties.Item("Activity Date").Value = Now
                MyCurrentDefaultItem2.UserProperties.Item("Type").Value = "Email (Received)"
                MyCurrentDefaultItem2.Subject = MySelectedObject.Subject
                MyCurrentDefaultItem2.HTMLBody = MySelectedObject.HTMLBody
                Dim opAttachments2 As Outlook.Attachments = MyCurrentDefaultItem2.Attachments
                ' The whole selected email is added by value, as a copy embedded in the note.
                opAttachments2.Add(MySelectedObject, , Outlook.OlAttachmentType.olByValue)
            End If

            ' The opportunity post is shown first, whether or not a note was built.
            MyCurrentDefaultItem.Display()
            If MySelectedObject IsNot Nothing AndAlso MySelectedObject.MessageClass = "IPM.Note" Then
                ' OppID is read from the opportunity post again just before the note is shown. The
                ' note is then displayed, followed by a second Display call on the opportunity
                ' post.
                MyCurrentDefaultItem2.UserProperties.Item("OppID").Value = MyCurrentDefaultItem.UserProperties.Item("OppID").Value
                MyCurrentDefaultItem2.Display()
                MyCurrentDefaultItem.Display()
            End If


        End If
        ' Only the local references are cleared; displayed posts are not closed by this.
        MyCurrentDefaultItem = Nothing
        MyCurrentDefaultItem2 = Nothing
        MySelectedObject = Nothing
    End Sub

    ''' <summary>
    ''' Builds a customer service post from the selected mail and the matching record, with the same
    ''' ID priority and lookup as the opportunity handler.
    ''' </summary>
    Private Sub PictureBox5_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Inquiry.Click

        ' As above, a failing step is skipped rather than ending the handler.
        On Error Resume Next

        Dim MyCurrentIDNumber As String = ""
        Dim MyCurrentIDObject As Object = Nothing
        Dim MyCurrentDefaultItem As Outlook.PostItem = Nothing
        Dim MyCurrentType As String = ""
        Dim myNameSpace As Outlook.NameSpace = Globals.ThisAddIn.Application.Session
        Dim myFolder As Outlook.MAPIFolder = myNameSpace.GetFolderFromID(FolderID, StoreID)
        ' Typed as MailItem, so a selection that is not mail fails this assignment.
        ' MySelectedObject then stays Nothing, and the subject, body and attachment steps fail and
        ' are skipped.
        Dim MySelectedObject As Outlook.MailItem = Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1)

        'Get Most relevant ID Field
        If MyCurrentOpptID <> "" Then
            ' This follows the same opportunity, contact, account order as the opportunity
            ' handler.
            MyCurrentIDNumber = MyCurrentOpptID
            MyCurrentType = "Opportunities"
        Else
            If MyCurrentContactID <> "" Then
                MyCurrentIDNumber = MyCurrentContactID
                MyCurrentType = "Account Contacts"
            Else
                If MyCurrentAccountID <> "" Then
                    MyCurrentIDNumber = MyCurrentAccountID
                    MyCurrentType = "Account Profiles"
                End If
            End If
        End If

        'Find Item 
        If MyCurrentType = "Account Profiles" Then
            MyCurrentIDObject = myFolder.Items.Find("[AccountID] = '" & MyCurrentIDNumber & "'")
        Else
            If MyCurrentType = "Account Contacts" Then
                MyCurrentIDObject = myFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & MyCurrentIDNumber & "'")
            Else
                If MyCurrentType = "Opportunities" Then
                    MyCurrentIDObject = myFolder.Folders("Opportunities").Items.Find("[OppID] = '" & MyCurrentIDNumber & "'")
                End If
            End If
        End If


        ' No customer service post is created when the lookup returns nothing.
        If (TypeName(MyCurrentIDObject) <> "Nothing") Then

            'BUILD INQUIRY POST
            MyCurrentDefaultItem = myFolder.Folders("Customer Service").Items.Add("IPM.Post.CustomerService")
            'General Properties
            MyCurrentDefaultItem.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            MyCurrentDefaultItem.UserProperties.Item("ContactID").Value = MyCurrentContactID
            ' OppID stays empty unless an opportunity ID was current.
            MyCurrentDefaultItem.UserProperties.Item("OppID").Value = MyCurrentOpptID
            'Read Only Properties
            If MyCurrentType = "Account Contacts" Then
                Dim foundContact As Outlook.ContactItem = Nothing
                ' For a contact record, the names come from the contact's company and full name.
                foundContact = TryCast(MyCurrentIDObject, Outlook.ContactItem)

                MyCurrentDefaultItem.UserProperties.Item("Account Name").Value = foundContact.CompanyName
                MyCurrentDefaultItem.UserProperties.Item("Contact Name").Value = foundContact.FullName

                foundContact = Nothing
            Else
                MyCurrentDefaultItem.UserProperties.Item("Account Name").Value = MyCurrentIDObject.userproperties("Account Name").value
                MyCurrentDefaultItem.UserProperties.Item("Contact Name").Value = MyCurrentIDObject.userproperties("Contact Name").value
            End If

            ' Here the opportunity name is read from the found record. The opportunity handler
            ' uses the selected item's subject instead.
            MyCurrentDefaultItem.UserProperties.Item("Opportunity Name").Value = MyCurrentIDObject.userproperties("Opportunity Name").value
            MyCurrentDefaultItem.UserProperties.Item("Account Manager").Value = MyCurrentIDObject.userproperties("Account Manager").value
            MyCurrentDefaultItem.UserProperties.Item("Team").Value = MyCurrentIDObject.userproperties("Team").value
            MyCurrentDefaultItem.UserProperties.Item("Alignment").Value = MyCurrentIDObject.userproperties("Alignment").value
            ' This placeholder value is left for the user to replace in the displayed form.
            MyCurrentDefaultItem.UserProperties.Item("Inquiry Type").Value = "---Please Select a Type---"
            ' The subject and HTML body are copied from the selected mail.
            MyCurrentDefaultItem.Subject = MySelectedObject.Subject
            MyCurrentDefaultItem.HTMLBody = MySelectedObject.HTMLBody

            'Add the Attachment and Display
            Dim opAttachments As Outlook.Attachments = MyCurrentDefaultItem.Attachments
            ' The selected mail is embedded by value before the post is shown.
            opAttachments.Add(MySelectedObject, , Outlook.OlAttachmentType.olByValue)
            MyCurrentDefaultItem.Display()

        End If
        ' This clears the local reference only; the displayed post stays open.
        MyCurrentDefaultItem = Nothing
    End Sub

End Class
