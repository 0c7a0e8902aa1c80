' Two button handlers on this Outlook form region turn the currently selected item into new
' records, drawing on a customer record found in this region's folder tree. Each handler refreshes
' the account and contact IDs from the form's text boxes and picks the most specific ID set among
' the opportunity, contact and account IDs. It then finds the matching record in this folder or in
' its "Account Contacts" or "Opportunities" subfolder, and copies that record's fields onto a new
' post item, which it opens for editing. Inquiry_Click builds a "Customer Service" post from a
' mail message. Opp_Click builds an opportunity post and, for plain mail, a linked entry in
' "Notes". The class fields MyCurrentAccountID, MyCurrentContactID and MyCurrentOpptID are shared
' by both handlers; neither handler sets the opportunity ID.
Imports System
Imports System.Windows.Forms
Imports System.Diagnostics
Imports Microsoft.Office.Interop.Outlook
Imports System.ComponentModel
Imports Microsoft.Office.Tools.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Common
Partial Public Class SalesOutlookFormRegion
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    Private Sub Inquiry_Click(sender As Object, e As EventArgs) Handles Inquiry.Click
        ' With On Error Resume Next, any failing COM call is skipped and execution continues at
        ' the next line, such as a missing subfolder, an undefined user property or a selection
        ' that is not a MailItem.
        On Error Resume Next
        Dim MyCurrentID As String = ""
        Dim myrecord As Object = Nothing
        Dim Inquiry As Outlook.PostItem = Nothing
        Dim Disp As String = ""
        ' Resolves the folder that hosts this form region from its own FolderID and StoreID; every
        ' lookup and new item below lives in it or in its named subfolders.
        Dim AccDb As Outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(Me.FolderID, Me.StoreID)
        ' Only the first item of the active explorer's selection is used, even when several are
        ' selected.
        Dim OlItem As Outlook.MailItem = CType(Globals.ThisAddIn.Application.ActiveExplorer.Selection(1), Outlook.MailItem)
        Dim myAttachments As Outlook.Attachments
        ' The account and contact IDs are re-read from the text boxes on every click, but
        ' MyCurrentOpptID keeps whatever value it already holds.
        MyCurrentAccountID = CurrentAID.Text
        MyCurrentContactID = CurrentCID.Text
        ' Priority is opportunity, then contact, then account. For example, with account "A1",
        ' contact "C7" and no opportunity, the contact branch wins and the search is for ContactID
        ' 'C7'. If all three are empty, Disp stays empty, no lookup runs and nothing is created.
        If MyCurrentOpptID <> "" Then
            MyCurrentID = MyCurrentOpptID
            Disp = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            MyCurrentID = MyCurrentContactID
            Disp = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            MyCurrentID = MyCurrentAccountID
            Disp = "Account Profiles"
        End If
        If Disp = "Account Profiles" Then
            ' Items.Find takes a restriction string with the ID placed inside single quotes and
            ' returns Nothing when no item matches.
            myrecord = AccDb.Items.Find("[AccountID] = '" & MyCurrentID & "'")
        ElseIf Disp = "Account Contacts" Then
            myrecord = AccDb.Folders("Account Contacts").Items.Find("[ContactID] = '" & MyCurrentID & "'")
        ElseIf Disp = "Opportunities" Then
            myrecord = AccDb.Folders("Opportunities").Items.Find("[OppID] = '" & MyCurrentID & "'")
        End If
        ' TypeName of a Nothing reference is "Nothing", so a new item is made only when the lookup
        ' found a record.
        If TypeName(myrecord) <> "Nothing" Then
            ' The custom message class makes the new post carry that form's user properties;
            ' UserProperties.Item returns Nothing for a field the form lacks, so its assignment
            ' fails and is skipped.
            Inquiry = AccDb.Folders("Customer Service").Items.Add("IPM.Post.CustomerService")
            Inquiry.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            Inquiry.UserProperties.Item("ContactID").Value = MyCurrentContactID
            Inquiry.UserProperties.Item("OppID").Value = MyCurrentOpptID
            If Disp = "Account Contacts" Then
                Dim mycontact As Outlook.ContactItem = Nothing
                ' Contact records are ContactItems, so the company and full name come from
                ' built-in properties rather than user properties.
                mycontact = TryCast(myrecord, Outlook.ContactItem)
                Inquiry.UserProperties.Item("Account Name").Value = mycontact.CompanyName
                Inquiry.UserProperties.Item("Contact Name").Value = mycontact.FullName
                mycontact = Nothing
            Else
                ' Profile and opportunity records are read late-bound through their own "Account
                ' Name" and "Contact Name" user properties.
                Inquiry.UserProperties.Item("Account Name").Value = myrecord.userproperties("Account Name").value
                Inquiry.UserProperties.Item("Contact Name").Value = myrecord.userproperties("Contact Name").value
            End If

            Inquiry.UserProperties.Item("Opportunity Name").Value = myrecord.userproperties("Opportunity Name").value
            Inquiry.UserProperties.Item("Account Manager").Value = myrecord.userproperties("Account Manager").value
            Inquiry.UserProperties.Item("Team").Value = myrecord.userproperties("Team").value
            Inquiry.UserProperties.Item("Alignment").Value = myrecord.userproperties("Alignment").value
            ' The placeholder text leaves the inquiry type for the user to choose in the opened
            ' form.
            Inquiry.UserProperties.Item("Inquiry Type").Value = "---Please Select a Type---"
            Inquiry.Subject = OlItem.Subject
            Inquiry.HTMLBody = OlItem.HTMLBody
            myAttachments = Inquiry.Attachments
            ' olByValue embeds a copy of the original message in the new post.
            myAttachments.Add(OlItem, , Outlook.OlAttachmentType.olByValue)
            ' The post is shown unsaved, and the user finishes and saves it.
            Inquiry.Display
        End If
        Inquiry = Nothing
    End Sub
    Private Sub Opp_Click(sender As Object, e As EventArgs) Handles Opp.Click
        On Error Resume Next
        Dim MyCurrentID As String = ""
        Dim myrecord As Object = Nothing
        Dim Opp As Outlook.PostItem = Nothing
        Dim Note As Outlook.PostItem = Nothing
        Dim Disp As String = ""
        Dim AccDb As Outlook.MAPIFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(Me.FolderID, Me.StoreID)
        ' Typed as Object, so Subject, MessageClass and HTMLBody are read late-bound on whatever
        ' kind of item is selected.
        Dim mySelection As Object = Globals.ThisAddIn.Application.ActiveExplorer.Selection(1)
        
        Dim myAttachments As Outlook.Attachments
        MyCurrentAccountID = CurrentAID.Text
        MyCurrentContactID = CurrentCID.Text
        If MyCurrentOpptID <> "" Then
            MyCurrentID = MyCurrentOpptID
            Disp = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            MyCurrentID = MyCurrentContactID
            Disp = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            MyCurrentID = MyCurrentAccountID
            Disp = "Account Profiles"
        End If
        If Disp = "Account Profiles" Then
            myrecord = AccDb.Items.Find("[AccountID] = '" & MyCurrentID & "'")
        ElseIf Disp = "Account Contacts" Then
            myrecord = AccDb.Folders("Account Contacts").Items.Find("[ContactID] = '" & MyCurrentID & "'")
        ElseIf Disp = "Opportunities" Then
            myrecord = AccDb.Folders("Opportunities").Items.Find("[OppID] = '" & MyCurrentID & "'")
        End If

        If TypeName(myrecord) <> "Nothing" Then
            ' The new opportunity receives the current OppID as well, which is non-empty only when
            ' the lookup used an opportunity record.
            Opp = AccDb.Folders("Opportunities").Items.Add("IPM.Post.Opportunity")
            Opp.UserProperties.Item("AccountID").Value = MyCurrentAccountID
            Opp.UserProperties.Item("ContactID").Value = MyCurrentContactID
            Opp.UserProperties.Item("OppID").Value = MyCurrentOpptID
            ' The opportunity name is taken from the selected item's subject.
            Opp.UserProperties.Item("Opportunity Name").Value = mySelection.Subject
            Opp.UserProperties.Item("Account Manager").Value = myrecord.userproperties("Account Manager").value
            Opp.UserProperties.Item("Team").Value = myrecord.userproperties("Team").value
            Opp.UserProperties.Item("Alignment").Value = myrecord.userproperties("Alignment").value
            Opp.UserProperties.Item("NSAccountID").Value = myrecord.UserProperties("NSAccountID").Value
            Opp.UserProperties.Item("NSContactID").Value = myrecord.UserProperties("NSContactID").Value
            Opp.UserProperties.Item("NSOppID").Value = myrecord.UserProperties("NSOppID").Value
            If Disp = "Account Contacts" Then
                Dim mycontact As Outlook.ContactItem = Nothing
                mycontact = TryCast(myrecord, Outlook.ContactItem)
                Opp.UserProperties.Item("Account Name").Value = mycontact.CompanyName
                Opp.UserProperties.Item("Contact Name").Value = mycontact.FullName
                Opp.UserProperties.Item("Contact1").Value = mycontact.FullName
                mycontact = Nothing
            Else
                Opp.UserProperties.Item("Account Name").Value = myrecord.userproperties("Account Name").value
                Opp.UserProperties.Item("Contact Name").Value = myrecord.userproperties("Contact Name").value
            End If

            ' Only items whose message class is exactly "IPM.Note" also get a note, so other mail
            ' classes and non-mail items get just the opportunity.
            If mySelection.MessageClass = "IPM.Note" Then
                Note = AccDb.Folders("Notes").Items.Add("IPM.Post.Note")
                Note.UserProperties.Item("Account Name").Value = myrecord.userproperties("Account Name").value
                ' FullName is a ContactItem property. On profile or opportunity records, the
                ' late-bound call fails and is skipped, leaving Contact Name unset.
                Note.UserProperties.Item("Contact Name").Value = myrecord.FullName
                Note.UserProperties.Item("AccountID").Value = MyCurrentAccountID
                Note.UserProperties.Item("ContactID").Value = MyCurrentContactID
                Note.UserProperties.Item("NSAccountID").Value = myrecord.UserProperties("NSAccountID").Value
                Note.UserProperties.Item("NSContactID").Value = myrecord.UserProperties("NSContactID").Value
                Note.UserProperties.Item("NSOppID").Value = myrecord.UserProperties("NSOppID").Value
                Note.UserProperties.Item("Opportunity Name").Value = mySelection.Subject
                Note.UserProperties.Item("Account Manager").Value = myrecord.userproperties("Account Manager").value
                Note.UserProperties.Item("Team").Value = myrecord.userproperties("Team").value
                Note.UserProperties.Item("Alignment").Value = myrecord.userproperties("Alignment").value
                ' Activity Date is stamped with the local time of the click.
                Note.UserProperties.Item("Activity Date").Value = Now()
                Note.UserProperties.Item("Type").Value = "Email (Received)"
                Note.Subject = mySelection.Subject
                Note.HTMLBody = mySelection.HTMLBody
                myAttachments = Note.Attachments
                myAttachments.Add(mySelection, , Outlook.OlAttachmentType.olByValue)
            End If
            Opp.Display
            If mySelection.MessageClass = "IPM.Note" Then
                ' OppID is copied from the opportunity after it is displayed, so the note takes
                ' whatever value the opportunity holds at that point.
                Note.UserProperties.Item("OppID").Value = Opp.UserProperties.Item("OppID").Value
                Note.Display
                ' Displaying the opportunity again after the note leaves the opportunity as the
                ' last window shown.
                Opp.Display
            End If
        End If
        ' Clearing these references drops this method's hold on the COM items; the opened windows
        ' stay open.
        Opp = Nothing
        Note = Nothing
        mySelection = Nothing
    End Sub
End Class
