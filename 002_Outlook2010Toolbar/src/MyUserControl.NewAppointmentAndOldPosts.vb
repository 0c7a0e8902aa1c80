' Handles three toolbar clicks that turn the mail selected in the active Outlook explorer into a
' new CRM item: an opportunity post, a customer-service post or a calendar appointment. Each
' handler reads the same control state: the current opportunity, contact and account IDs, plus the
' folder and store IDs. It picks the most specific ID that is set and finds the matching record in
' the CRM folder tree. Fields from that record are copied into user properties of the new item,
' the mail's subject or body is copied, and the mail itself is attached before the item is shown
' for editing. Under On Error Resume Next, a failing step is skipped and the remaining steps still
' run.
Imports System.Runtime.InteropServices.Marshal
Imports outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms

Imports System

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

#Region "Fields"

#End Region

    ''' <summary>
    ''' Always creates an opportunity post in the Opportunities subfolder, whatever kind of record
    ''' was matched, so a mail filed against a contact or account still lands among opportunities.
    ''' </summary>
    Private Sub PictureBox4_Click(sender As System.Object, e As System.EventArgs)
        ' From here on, a failing statement is skipped rather than raised. For example, if the
        ' selection is not a mail item, the cast below fails, and the subject, body and attachment
        ' steps are skipped.
        On Error Resume Next
        Dim myID As String = ""
        Dim myItem As Object = Nothing
        Dim myNewPost As outlook.PostItem = Nothing
        Dim mySelectedType As String = ""

        ' FolderID and StoreID locate the root CRM folder. Account profiles are found in it
        ' directly, while contacts and opportunities sit in named subfolders.
        Dim myOlFolder As outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        ' Only the first selected item is used, even when several are selected.
        Dim myActiveMail As outlook.MailItem = CType(Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1), outlook.MailItem)
        ' Picks the most specific ID that is set: opportunity first, then contact, then account.
        ' With both an opportunity ID and a contact ID set, the opportunity is looked up. If all
        ' three are empty, no type is chosen, myItem stays Nothing and no post is made.
        If MyCurrentOpptID <> "" Then
            myID = MyCurrentOpptID
            mySelectedType = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            myID = MyCurrentContactID
            mySelectedType = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            myID = MyCurrentAccountID
            mySelectedType = "Account Profiles"
        End If
        If mySelectedType = "Account Profiles" Then
            ' Items.Find takes a filter on the user property and returns the first match or
            ' Nothing. With myID equal to A7, the filter reads [AccountID] = 'A7'.
            myItem = myOlFolder.Items.Find("[AccountID] = '" & myID & "'")
        ElseIf mySelectedType = "Account Contacts" Then
            myItem = myOlFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & myID & "'")
        ElseIf mySelectedType = "Opportunities" Then
            myItem = myOlFolder.Folders("Opportunities").Items.Find("[OppID] = '" & myID & "'")
        End If

        ' TypeName returns the text Nothing when Find matched no item, so this tests that a record
        ' was found.
        If TypeName(myItem) <> "Nothing" Then
            myNewPost = CType(myOlFolder.Folders("Opportunities").Items.Add("IPM.Post.Opportunity"), outlook.PostItem)
            ' All three IDs are copied as they stand, empty ones included, so the post keeps every
            ' link the control currently holds.
            myNewPost.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            myNewPost.UserProperties.Item("ContactID").Value = MyCurrentContactID
            myNewPost.UserProperties.Item("OppID").Value = MyCurrentOpptID
            If mySelectedType = "Account Contacts" Then
                Dim tempContact As outlook.ContactItem = Nothing
                ' Contacts are standard contact items, so names come from built-in properties
                ' rather than user properties. TryCast yields Nothing for any other item type.
                tempContact = TryCast(myItem, outlook.ContactItem)
                myNewPost.UserProperties.Item("Account Name").Value = tempContact.CompanyName
                myNewPost.UserProperties.Item("Contact Name").Value = tempContact.FullName
                myNewPost.UserProperties.Item("Contact1").Value = tempContact.FullName
                tempContact = Nothing
            Else
                myNewPost.UserProperties.Item("Account Name").Value = myItem.userproperties("Account Name").value
                myNewPost.UserProperties.Item("Contact Name").Value = myItem.userproperties("Contact Name").value
            End If
            ' These properties are read from the found record whatever its type. When the record
            ' has no such property, the error is skipped and that field on the post stays unset.
            myNewPost.UserProperties.Item("Opportunity Name").Value = myItem.userproperties("Opportunity Name").value
            myNewPost.UserProperties.Item("Account Manager").Value = myItem.userproperties("Account Manager").value
            myNewPost.UserProperties.Item("Team").Value = myItem.userproperties("Team").value
            myNewPost.UserProperties.Item("Alignment").Value = myItem.userproperties("Alignment").value

            myNewPost.Subject = myActiveMail.Subject
            myNewPost.HTMLBody = myActiveMail.HTMLBody
            Dim myAttachments As Outlook.Attachments = myNewPost.Attachments
            ' olByValue attaches a copy of the selected mail to the post.
            myAttachments.Add(myActiveMail, , Outlook.OlAttachmentType.olByValue)
            ' Display opens the post for the user to edit and send; nothing here saves it.
            myNewPost.Display()
        End If
        myNewPost = Nothing
    End Sub

    ''' <summary>
    ''' Follows the same lookup as PictureBox4_Click, but builds a customer-service form in the
    ''' Customer Service subfolder, and its Inquiry Type starts on a placeholder prompt.
    ''' </summary>
    Private Sub PictureBox5_Click(sender As System.Object, e As System.EventArgs)
        On Error Resume Next
        Dim myID As String = ""
        Dim myItem As Object = Nothing
        Dim myNewPost As outlook.PostItem = Nothing
        Dim mySelectedType As String = ""

        Dim myOlFolder As outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        Dim myActiveMail As outlook.MailItem = CType(Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1), outlook.MailItem)
        If MyCurrentOpptID <> "" Then
            myID = MyCurrentOpptID
            mySelectedType = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            myID = MyCurrentContactID
            mySelectedType = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            myID = MyCurrentAccountID
            mySelectedType = "Account Profiles"
        End If
        If mySelectedType = "Account Profiles" Then
            myItem = myOlFolder.Items.Find("[AccountID] = '" & myID & "'")
        ElseIf mySelectedType = "Account Contacts" Then
            myItem = myOlFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & myID & "'")
        ElseIf mySelectedType = "Opportunities" Then
            myItem = myOlFolder.Folders("Opportunities").Items.Find("[OppID] = '" & myID & "'")
        End If
        If TypeName(myItem) <> "Nothing" Then
            myNewPost = CType(myOlFolder.Folders("Customer Service").Items.Add("IPM.Post.CustomerService"), outlook.PostItem)
            myNewPost.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            myNewPost.UserProperties.Item("ContactID").Value = MyCurrentContactID
            myNewPost.UserProperties.Item("OppID").Value = MyCurrentOpptID
            If mySelectedType = "Account Contacts" Then
                Dim tempContact As outlook.ContactItem = Nothing
                tempContact = TryCast(myItem, outlook.ContactItem)
                myNewPost.UserProperties.Item("Account Name").Value = tempContact.CompanyName
                myNewPost.UserProperties.Item("Contact Name").Value = tempContact.FullName
                tempContact = Nothing
            Else
                myNewPost.UserProperties.Item("Account Name").Value = myItem.userproperties("Account Name").value
                myNewPost.UserProperties.Item("Contact Name").Value = myItem.userproperties("Contact Name").value
            End If

            myNewPost.UserProperties.Item("Opportunity Name").Value = myItem.userproperties("Opportunity Name").value
            myNewPost.UserProperties.Item("Account Manager").Value = myItem.userproperties("Account Manager").value
            myNewPost.UserProperties.Item("Team").Value = myItem.userproperties("Team").value
            myNewPost.UserProperties.Item("Alignment").Value = myItem.userproperties("Alignment").value
            ' The placeholder text stands in until the user picks a real inquiry type on the form.
            myNewPost.UserProperties.Item("Inquiry Type").Value = "---Please Select a Type---"

            myNewPost.Subject = myActiveMail.Subject
            myNewPost.HTMLBody = myActiveMail.HTMLBody
            Dim myAttachments As Outlook.Attachments = myNewPost.Attachments
            myAttachments.Add(myActiveMail, , Outlook.OlAttachmentType.olByValue)
            myNewPost.Display()
        End If
        myNewPost = Nothing
    End Sub

    ''' <summary>
    ''' Handles the Appt button. It builds an appointment in the default calendar rather than in the
    ''' CRM folders, with a subject made from the found record.
    ''' </summary>
    Private Sub PictureBox6_Click(sender As System.Object, e As System.EventArgs) Handles Appt.Click
        On Error Resume Next
        Dim myID As String = ""
        Dim myItem As Object = Nothing
        Dim myNewAppt As outlook._AppointmentItem = Nothing
        Dim mySelectedType As String = ""

        Dim myOlFolder As outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        Dim myActiveMail As outlook.MailItem = CType(Globals.ThisAddIn.Application.ActiveExplorer.Selection.Item(1), outlook.MailItem)
        If MyCurrentOpptID <> "" Then
            myID = MyCurrentOpptID
            mySelectedType = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            myID = MyCurrentContactID
            mySelectedType = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            myID = MyCurrentAccountID
            mySelectedType = "Account Profiles"
        End If
        If mySelectedType = "Account Profiles" Then
            myItem = myOlFolder.Items.Find("[AccountID] = '" & myID & "'")
        ElseIf mySelectedType = "Account Contacts" Then
            myItem = myOlFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & myID & "'")
        ElseIf mySelectedType = "Opportunities" Then
            myItem = myOlFolder.Folders("Opportunities").Items.Find("[OppID] = '" & myID & "'")
        End If
        If TypeName(myItem) <> "Nothing" Then

            ' The custom appointment message class is added to the user's default Calendar folder,
            ' so the appointment is kept apart from the CRM folder tree.
            myNewAppt = CType(Globals.ThisAddIn.Application.Session.GetDefaultFolder( _
            Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar).Items.Add("IPM.Appointment.SalesOutlookAppt"),  _
            Microsoft.Office.Interop.Outlook._AppointmentItem)
            myNewAppt.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            myNewAppt.UserProperties.Item("ContactID").Value = MyCurrentContactID
            myNewAppt.UserProperties.Item("OppID").Value = MyCurrentOpptID
            If mySelectedType = "Account Contacts" Then
                ' myItem is declared as Object, so these reads are late-bound and succeed only
                ' when the found item is a contact. For example, company Acme and name Jo Lee give
                ' a subject starting Acme Jo Lee, followed by the business phone and city.
                myNewAppt.UserProperties.Item("Account Name").Value = myItem.CompanyName
                myNewAppt.UserProperties.Item("Contact Name").Value = myItem.FullName
                myNewAppt.Subject = myItem.CompanyName & " " & myItem.FullName & " " & myItem.BusinessTelephoneNumber & " " & myItem.BusinessAddressCity
            End If
            If mySelectedType = "Account Profiles" Then
                myNewAppt.UserProperties.Item("Account Name").Value = myItem.userproperties("Account Name").value
                myNewAppt.UserProperties.Item("Contact Name").Value = myItem.userproperties("Contact Name").value
                ' The account subject joins the account name and phone with a dash, as in Acme -
                ' 0100. The opportunity subject below puts the opportunity name in place of the
                ' phone.
                myNewAppt.Subject = myItem.userproperties("Account Name").value & " - " & myItem.userproperties("AccountPhone").value
            End If
            If mySelectedType = "Opportunities" Then
                myNewAppt.UserProperties.Item("Account Name").Value = myItem.userproperties("Account Name").value
                myNewAppt.UserProperties.Item("Contact Name").Value = myItem.userproperties("Contact Name").value
                myNewAppt.Subject = myItem.userproperties("Account Name").value & " - " & myItem.userproperties("Opportunity Name").value
            End If
            ' These shared fields are copied after the per-type block, so they are read from the
            ' record whatever branch ran above.
            myNewAppt.UserProperties.Item("Opportunity Name").Value = myItem.userproperties("Opportunity Name").value
            myNewAppt.UserProperties.Item("Account Manager").Value = myItem.userproperties("Account Manager").value
            myNewAppt.UserProperties.Item("Team").Value = myItem.userproperties("Team").value
            myNewAppt.UserProperties.Item("Alignment").Value = myItem.userproperties("Alignment").value
            ' RTFBody is copied because appointment items carry their body as rich text rather
            ' than HTML, unlike the posts above.
            myNewAppt.RTFBody = myActiveMail.RTFBody
            Dim myAttachments As Outlook.Attachments = myNewAppt.Attachments
            myAttachments.Add(myActiveMail, , Outlook.OlAttachmentType.olByValue)
            myNewAppt.Display()
            myNewAppt.Display()
        End If
        ' Only the local reference is cleared; the appointment stays open for the user.
        myNewAppt = Nothing
    End Sub

End Class
