' Two click handlers create new Outlook post items from the item selected in the active explorer.
' Each handler copies custom fields from a record it looks up in the folder identified by the
' class's FolderID and StoreID. Both pick the most specific non-empty current ID, search the
' matching folder for the record, and build nothing when no record is found. Opp_Click creates an
' opportunity and, for a received email, a linked note holding the email body and a copy of the
' message. Inquiry_Click creates a customer service item with the email attached.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Partial Public Class MyUserControl
    Inherits UserControl

    Private Sub Opp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Any failing statement is skipped and execution carries on at the next one, so a missing
        ' subfolder, user property or selection leaves that step undone instead of stopping the
        ' handler.
        On Error Resume Next
        Dim ID As String = ""
        Dim rec As Object = Nothing
        Dim myopp As PostItem = Nothing
        Dim mynote As PostItem = Nothing
        Dim level As String = ""

        'creates a namespace object
        Dim oNS As Outlook.NameSpace
        'create a folder object
        Dim oFolder As Outlook.MAPIFolder
        Dim myselection As Object
        'create a namespace object
        oNS = Globals.ThisAddIn.Application.Session

        'use the getFolderFromID method to get the folder
        oFolder = oNS.GetFolderFromID(Me.FolderID, Me.StoreID)
        ' Only the first selected item is used, and it is held as Object so that Subject, HTMLBody
        ' and MessageClass are resolved late for whatever item type is selected.
        myselection = Globals.ThisAddIn.Application.ActiveExplorer().Selection.Item(1)

        ' The opportunity ID wins over the contact ID, and the contact ID over the account ID. For
        ' example, opportunity "", contact "C1" and account "A1" give level "Account Contacts" and
        ' ID "C1". If all three are empty, level stays "", no search runs and rec stays Nothing.
        If MyCurrentOpptID <> "" Then
            ID = MyCurrentOpptID
            level = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            ID = MyCurrentContactID
            level = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            ID = MyCurrentAccountID
            level = "Account Profiles"
        End If



        If level = "Account Profiles" Then
            ' Single quotes are doubled so the ID stays inside the quoted filter value, so O'Neil
            ' becomes 'O''Neil'. Account profiles are searched in the folder itself, the other
            ' levels in named subfolders.
            rec = oFolder.Items.Find("[AccountID] = '" & Replace(ID, "'", "''") & "'")
        ElseIf level = "Account Contacts" Then
            rec = oFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & Replace(ID, "'", "''") & "'")
        ElseIf level = "Opportunities" Then
            rec = oFolder.Folders("Opportunities").Items.Find("[OppID] = '" & Replace(ID, "'", "''") & "'")
        End If

        ' TypeName gives "Nothing" when Find had no match, so no item is created in that case.
        If TypeName(rec) <> "Nothing" Then

            ' The new item is added to the Opportunities subfolder with a custom message class and
            ' is only displayed here, not saved.
            myopp = oFolder.Folders("Opportunities").Items.Add("IPM.Post.Opportunity")
            ' All three current IDs are copied, including empty ones, so the new item carries the
            ' exact context that selected the record.
            myopp.UserProperties("AccountID").Value = MyCurrentAccountID
            myopp.UserProperties("ContactID").Value = MyCurrentContactID
            myopp.UserProperties("OppID").Value = MyCurrentOpptID
            myopp.UserProperties("Opportunity Name").Value = myselection.Subject
            myopp.UserProperties("Account Manager").Value = rec.userproperties("Account Manager").value
            myopp.UserProperties("Team").Value = rec.userproperties("Team").value
            myopp.UserProperties("Alignment").Value = rec.userproperties("Alignment").value

            myopp.UserProperties("NSAccountID").Value = rec.UserProperties("NSAccountID").Value
            myopp.UserProperties("NSContactID").Value = rec.UserProperties("NSContactID").Value
            myopp.UserProperties("NSOppID").Value = rec.UserProperties("NSOppID").Value

            ' Contact records are read as ContactItem, so the account and contact names come from
            ' the built-in CompanyName and FullName properties rather than from user properties.
            If level = "Account Contacts" Then


                Dim myrec As ContactItem = Nothing

                myrec = TryCast(rec, Outlook.ContactItem)
                myopp.UserProperties("Account Name").Value = myrec.CompanyName

                myopp.UserProperties("Contact Name").Value = myrec.FullName
                myopp.UserProperties("Contact1").Value = myrec.FullName
                myrec = Nothing
            Else
                myopp.UserProperties("Account Name").Value = rec.userproperties("Account Name").value
                myopp.UserProperties("Contact Name").Value = rec.userproperties("Contact Name").value
            End If

            ' A note is made only when the message class is exactly "IPM.Note", so other selected
            ' item types get an opportunity without a note.
            If myselection IsNot Nothing AndAlso myselection.MessageClass = "IPM.Note" Then
                'this is an email
                mynote = oFolder.Folders("Notes").Items.Add("IPM.Post.Note")
                mynote.UserProperties("Account Name").Value = myopp.UserProperties("Account Name").Value
                mynote.UserProperties("Contact Name").Value = myopp.UserProperties("Contact Name").Value
                mynote.UserProperties("AccountID").Value = MyCurrentAccountID
                mynote.UserProperties("ContactID").Value = MyCurrentContactID
                mynote.UserProperties("NSAccountID").Value = rec.UserProperties("NSAccountID").Value
                mynote.UserProperties("NSContactID").Value = rec.UserProperties("NSContactID").Value
                mynote.UserProperties("NSOppID").Value = rec.UserProperties("NSOppID").Value
                mynote.UserProperties("Opportunity Name").Value = myselection.Subject
                mynote.UserProperties("Account Manager").Value = rec.userproperties("Account Manager").value
                mynote.UserProperties("Team").Value = rec.userproperties("Team").value
                mynote.UserProperties("Alignment").Value = rec.userproperties("Alignment").value
                ' The activity date is the time of the click, not when the email was received.
                mynote.UserProperties("Activity Date").Value = Now()
                mynote.UserProperties("Type").Value = "Email (Received)"

                mynote.Subject = myselection.Subject
                mynote.HTMLBody = myselection.HTMLBody

                Dim attachments As Outlook.Attachments = mynote.Attachments
                ' Attaching by value embeds a copy of the selected email in the note.
                attachments.Add(myselection, , Outlook.OlAttachmentType.olByValue)


            End If
            myopp.Display()
            If myselection IsNot Nothing AndAlso myselection.MessageClass = "IPM.Note" Then
                ' The note's OppID is copied from the opportunity after the opportunity is
                ' displayed, so it takes the opportunity's value at that point rather than
                ' MyCurrentOpptID directly.
                mynote.UserProperties("OppID").Value = myopp.UserProperties("OppID").Value
                mynote.Display()

                ' Displaying the opportunity again after the note brings its window back in front.
                myopp.Display()
            End If


        End If

        myopp = Nothing
        mynote = Nothing
        myselection = Nothing
    End Sub

    Private Sub Inquiry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim ID As String = ""
        Dim rec As Object = Nothing
        Dim mysupp As PostItem = Nothing
        Dim level As String = ""

        'creates a namespace object
        Dim oNS As Outlook.NameSpace
        'create a folder object
        Dim oFolder As Outlook.MAPIFolder
        ' Typed as MailItem, so when the selected item is not mail the assignment fails and, under
        ' Resume Next, myselection stays Nothing and the subject, body and attachment steps do
        ' nothing.
        Dim myselection As Outlook.MailItem
        'create a namespace object
        oNS = Globals.ThisAddIn.Application.Session

        'use the getFolderFromID method to get the folder
        oFolder = oNS.GetFolderFromID(Me.FolderID, Me.StoreID)
        myselection = Globals.ThisAddIn.Application.ActiveExplorer().Selection.Item(1)

        If MyCurrentOpptID <> "" Then
            ID = MyCurrentOpptID
            level = "Opportunities"
        ElseIf MyCurrentContactID <> "" Then
            ID = MyCurrentContactID
            level = "Account Contacts"
        ElseIf MyCurrentAccountID <> "" Then
            ID = MyCurrentAccountID
            level = "Account Profiles"
        End If



        If level = "Account Profiles" Then
            rec = oFolder.Items.Find("[AccountID] = '" & Replace(ID, "'", "''") & "'")
        ElseIf level = "Account Contacts" Then
            rec = oFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & Replace(ID, "'", "''") & "'")
        ElseIf level = "Opportunities" Then
            rec = oFolder.Folders("Opportunities").Items.Find("[OppID] = '" & Replace(ID, "'", "''") & "'")
        End If

        If TypeName(rec) <> "Nothing" Then


            ' Customer service items go into the "Customer Service" subfolder with their own
            ' message class.
            mysupp = oFolder.Folders("Customer Service").Items.Add("IPM.Post.CustomerService")
            mysupp.UserProperties("AccountID").Value = MyCurrentAccountID
            mysupp.UserProperties("ContactID").Value = MyCurrentContactID
            mysupp.UserProperties("OppID").Value = MyCurrentOpptID
            If level = "Account Contacts" Then


                Dim myrec As ContactItem = Nothing

                myrec = TryCast(rec, Outlook.ContactItem)
                mysupp.UserProperties("Account Name").Value = myrec.CompanyName
                mysupp.UserProperties("Contact Name").Value = myrec.FullName
                myrec = Nothing
            Else
                mysupp.UserProperties("Account Name").Value = rec.userproperties("Account Name").value
                mysupp.UserProperties("Contact Name").Value = rec.userproperties("Contact Name").value


            End If
            ' Unlike Opp_Click, the opportunity name comes from the found record at every level
            ' rather than from the email subject.
            mysupp.UserProperties("Opportunity Name").Value = rec.userproperties("Opportunity Name").value
            mysupp.UserProperties("Account Manager").Value = rec.userproperties("Account Manager").value
            mysupp.UserProperties("Team").Value = rec.userproperties("Team").value
            mysupp.UserProperties("Alignment").Value = rec.userproperties("Alignment").value
            ' A placeholder value is stored so the form opens with no real inquiry type chosen.
            mysupp.UserProperties("Inquiry Type").Value = "---Please Select a Type---"

            mysupp.Subject = myselection.Subject
            mysupp.HTMLBody = myselection.HTMLBody

            Dim attachments As Outlook.Attachments = mysupp.Attachments
            ' The email is attached without a message class check, unlike the note in Opp_Click.
            attachments.Add(myselection, , Outlook.OlAttachmentType.olByValue)
            mysupp.Display()
        End If

        mysupp = Nothing
    End Sub


End Class
