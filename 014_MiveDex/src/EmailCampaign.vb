' Lets the user pick a campaign (a product group) for the item open in the active Outlook
' inspector, lays out that campaign's template items in a grid with a date for each row, and then
' schedules the campaign. Every handler reads the profile folder and store IDs from the add-in's
' registry key under HKEY_CURRENT_USER and uses them to reach the Drop Downs folder that holds the
' templates. Load fills the campaign list, changing the campaign or the spacing rebuilds the grid
' rows (subject, date, Other, RecordType), and Button1 turns each row into a task in the Global
' Tasks folder. oldcampaignclick instead builds one personalized email per row from the same grid
' and displays or sends it. Most handlers run under On Error Resume Next, so a failing statement
' is skipped and the code carries on with the next one.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' A Windows Forms dialog. The schedule, cancel and done paths end by hiding, closing and disposing
''' it, so an instance is not reused. The early exits in Button1_Click, for a declined date check or
''' a contact without an email address, leave it open.
''' </summary>
Public Class EmailCampaign
    ''' <summary>
    ''' Starts True. In this class it is written only at the end of cbSpacing_SelectedIndexChanged,
    ''' where it becomes False after the first spacing change.
    ''' </summary>
    Dim donotsetdates As Boolean = True
    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' Sends the campaign as real mail, one message per grid row. For each row it finds the Drop
    ''' Downs post whose subject equals column 0 and turns that post into a temporary .oft file. It
    ''' creates a message from the file and addresses it to the open contact's first two addresses.
    ''' It fills the %...% placeholders from a matching contact and from the registry, then displays
    ''' or sends the message with the row's date as its deferred delivery time. A missing template
    ''' ends the run at done, which also closes the form.
    ''' </summary>
    Private Sub oldcampaignclick()

        Dim objMail As PostItem
        Dim objPost As Object
        Dim objFolder As MAPIFolder
        Dim objItem As Object
        Dim myEntryID
        Dim myStoreID
        Dim objOlok As Object
        Dim objSafeMailItem As Object
        Dim mySafeMailItem
        Dim myMailItem As PostItem
        Dim newemailplaceholder As String = ""
        Dim msgObj As Object
        Dim bolnewitem As Boolean = True
        Dim wdDoc As New Microsoft.Office.Interop.Word.Document
        Dim i As Integer
        Dim currentUserName As String

        'find user data
        Dim regKey As RegistryKey
        ' From here on a failing statement is skipped and the next one runs, so a failed
        ' placeholder or property read does not stop the message from being built.
        On Error Resume Next
        ' CreateSubKey opens the key and creates it if it is absent. On a first run the reads
        ' below therefore return empty values instead of failing.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        'assign field value
        Dim myAccountProfileFolder As String
        Dim myAccountProfileStore As String
        Dim myUserName As String
        Dim myAppdataSOFolder As String
        Dim myAppdataTempFolder As String

        ' GetValue returns Nothing for a missing value name, and Convert.ToString turns that into
        ' an empty string, so these three strings are never Nothing.
        myAccountProfileFolder = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        myAccountProfileStore = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        myUserName = Convert.ToString(regKey.GetValue("UserName"))

        ' Per-user folder where each row's temporary .oft template is written and then removed
        ' again.
        myAppdataSOFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"
        myAppdataTempFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\S"


        Dim campaignName As String = ComboBox1.Text
        ' With no campaign text there is no row set to work from. The handler reports this and
        ' goes to done, which closes the form.
        If campaignName = "" Then
            MsgBox("An invalid Campaign was selected.  Please select a valid Campaign and try again.", MsgBoxStyle.Information, "JalviLin")
            GoTo done
        End If

        ' The item open in the active inspector is the campaign's target. It is held as Object so
        ' that both contact and mail items can be read late-bound below.
        objItem = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem
        ' The optional follow-up task gets six text user properties copied from the contact plus a
        ' fresh TaskID. It is only displayed for the user to finish, never saved here. TryCast
        ' gives Nothing when the open item is not a contact, and the property copies then fail and
        ' are skipped.
        If AddaTask.Checked = True Then
            Dim objThisContact As ContactItem
            Dim objTaskLogMessage As TaskItem

            objThisContact = TryCast(objItem, ContactItem)
            objTaskLogMessage = Globals.JalviLin_AddIn.Application.CreateItem(OlItemType.olTaskItem)

            objTaskLogMessage.UserProperties.Add("Account Name", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("AccountID", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("Contact Name", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("ContactID", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("Alignment", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("TaskID", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties("Account Name").Value = objThisContact.CompanyName
            objTaskLogMessage.UserProperties("AccountID").Value = objThisContact.UserProperties("AccountID").Value
            objTaskLogMessage.UserProperties("ContactID").Value = objThisContact.UserProperties("ContactID").Value
            objTaskLogMessage.UserProperties("Alignment").Value = objThisContact.UserProperties("Alignment").Value
            objTaskLogMessage.UserProperties("Contact Name").Value = objThisContact.FirstName & " " & objThisContact.LastName
            objTaskLogMessage.UserProperties("TaskID").Value = Mapping.GenerateID()

            objTaskLogMessage.Subject = "Follow Up on Campaign - " & campaignName
            objTaskLogMessage.Display()
            objThisContact = Nothing
        End If
        If InStr(objItem.messsageclass, "IPM.Contact") > 0 Then


            objItem.body = Now & " Email Campaign '" & ComboBox1.SelectedItem & "' was scheduled. " & currentUserName & Chr(13) & objItem.body
            objItem.save

        End If
        ' Drop Downs is a subfolder of the stored profile folder. Its Parent, taken next, is the
        ' profile folder itself, which the contact lookup below uses for Account Contacts and, one
        ' level higher, Leads.
        objFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(myAccountProfileFolder, myAccountProfileStore).Folders("Drop Downs")

        Dim accountfolder As Folder = objFolder.Parent
        i = 0

        ' The last index is RowCount - 2, so the grid's final row is left out. With RowCount 4 the
        ' loop visits rows 0, 1 and 2.
        For i = 0 To TemplatesView.RowCount - 2

            ' Single quotes are doubled for the Find filter. A subject such as O'Neil becomes
            ' [Subject] = 'O''Neil'.
            Dim str As String = Replace(TemplatesView.Rows(i).Cells(0).Value, "'", "''")

            ' Find returns the first post with that exact subject, or Nothing, which the check
            ' below treats as an invalid template.
            objMail = objFolder.Items.Find("[Subject] = '" & str & "'")

            ' The dialog is hidden and a wait window is made for this row. The wait window is
            ' closed again before the message is displayed or sent.
            Me.Hide()

            Dim child As New frmWait
            child.Label1.Text = "Loading email template " & TemplatesView.Rows(i).Cells(0).Value
            child.Show()
            child.Refresh()
            If objMail Is Nothing Then
                MsgBox("The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
                GoTo done
            End If
            ' The wrapper object made from this ProgID copies the template post into a new post
            ' item. That copy, not the template, is the one that gets changed and deleted.
            objSafeMailItem = CreateObject("JalviLinOMG.SafePostItem")
            objSafeMailItem.Item = objMail

            myMailItem = Globals.JalviLin_AddIn.Application.CreateItem(OlItemType.olPostItem)
            objSafeMailItem.CopyTo(myMailItem)

            ' The copy is saved so that it has an EntryID and is then fetched again by that ID.
            ' The fetched item is the one wrapped next.
            myMailItem.Save()
            myEntryID = myMailItem.EntryID

            myMailItem = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(myEntryID)

            mySafeMailItem = CreateObject("JalviLinOMG.SafeMailItem")
            mySafeMailItem.Item = myMailItem
            ' The message class is switched to IPM.Note before SaveAs, so the .oft, and the
            ' MailItem made from it below, is a mail message. The temporary post is deleted once
            ' the file exists.
            mySafeMailItem.MessageClass = "IPM.Note"
            mySafeMailItem.Save()
            mySafeMailItem.SaveAs(myAppdataSOFolder & "\MyEmailTemplate.oft", Outlook.OlSaveAsType.olTemplate)
            myMailItem.Delete()
            Dim NewItem As MailItem
            Dim NewItem2 As MailItem

            NewItem = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem

            ' The message is created from the file first and the file is deleted after. Every row
            ' uses the same file name, so each row's file is gone before the next row writes its
            ' own.
            NewItem2 = Globals.JalviLin_AddIn.Application.CreateItemFromTemplate(myAppdataSOFolder & "\MyEmailTemplate.oft")
            Kill(myAppdataSOFolder & "\MyEmailTemplate.oft")

            ' The new message takes the template post's subject, and the template post is then
            ' closed with its changes discarded.
            NewItem2.Subject = objMail.Subject

            objMail.Close(OlInspectorClose.olDiscard)


            newemailplaceholder = ""

            myEntryID = objItem.EntryID()
            myStoreID = objFolder.StoreID

            Dim mailaddress1
            Dim mailaddress2
            ' Mid takes the first 11 characters, which is exactly the length of "IPM.Contact".
            ' Custom contact classes such as IPM.Contact.Something therefore also supply
            ' addresses.
            If Mid(objItem.MessageClass, 1, 11) = "IPM.Contact" Then
                mailaddress1 = objItem.Email1Address
                mailaddress2 = objItem.Email2Address

            End If

            currentUserName = Mapping.GetUserName()


            If objItem.MessageClass = "IPM.Note" Then

                objItem.Recipients.ResolveAll()
                objItem.Mileage = objItem.Mileage

            End If
            ' The address list always starts with a separator. With Email1Address "a@x" and an
            ' empty Email2Address, To becomes ";a@x;".
            newemailplaceholder = newemailplaceholder & ";" & mailaddress1 & ";" & mailaddress2
            NewItem2.To = newemailplaceholder
            Dim objAcctContact2 As Microsoft.Office.Interop.Outlook.ContactItem
            Dim NewItem3 As MailItem
            Dim searchtext As String
            ' The contact used for the placeholders is the open item when it is a contact.
            ' Otherwise the open item is read as a mail item, and its sender address drives the
            ' search below.
            objAcctContact2 = TryCast(objItem, ContactItem)
            NewItem3 = CObj(TryCast(objItem, ContactItem))
            If TypeName(objAcctContact2) = "Nothing" Then
                NewItem3 = TryCast(objItem, MailItem)
            End If

            ' A DASL filter, marked by the "@SQL=" prefix, that ORs three named MAPI properties of
            ' one property set. Each must contain the sender address, with single quotes doubled
            ' as in the subject filter.
            searchtext = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" & Chr(34) & " Like '%" & Replace(NewItem3.SenderEmailAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f" & Chr(34) & " Like '%" & Replace(NewItem3.SenderEmailAddress, "'", "''") & "%' OR " & Chr(34) & "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f" & Chr(34) & " Like '%" & Replace(NewItem3.SenderEmailAddress, "'", "''") & "%'"

            If TypeName(objAcctContact2) = "Nothing" Then
                ' Account Contacts sits in the profile folder, the parent of Drop Downs. It is
                ' searched only when the open item was not already a contact.
                objAcctContact2 = accountfolder.Folders("Account Contacts").Items.Find(searchtext)
            End If
            'If item can't be found in account then just look at Leads folder
            If TypeName(objAcctContact2) = "Nothing" Then
                ' Leads is one level higher again, under the parent of the profile folder.
                objAcctContact2 = accountfolder.Parent.Folders("Leads").items.find(searchtext)
            End If
            ' With a contact found, each contact placeholder is replaced from that contact.
            ' Replace swaps every occurrence, and the InStr test only skips the work when the
            ' token is absent. For example "Dear %FIRSTNAME%" with FirstName "Ann" becomes "Dear
            ' Ann".
            If TypeName(objAcctContact2) <> "Nothing" Then
                If InStr(NewItem2.HTMLBody, "%JOBTITLE%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%JOBTITLE%", objAcctContact2.JobTitle)
                    NewItem2.HTMLBody = tempbody
                End If

                If InStr(NewItem2.HTMLBody, "%ADDRESS%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%ADDRESS%", objAcctContact2.BusinessAddress)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%PHONE%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%PHONE%", objAcctContact2.BusinessTelephoneNumber)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%MOBILE%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%MOBILE%", objAcctContact2.MobileTelephoneNumber)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%FIRSTNAME%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%FIRSTNAME%", objAcctContact2.FirstName)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%LASTNAME%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%LASTNAME%", objAcctContact2.LastName)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%EMAIL%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%EMAIL%", objAcctContact2.Email1Address)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%ACCOUNTMANAGER%") > 0 Then
                    Dim tempbody As String
                    ' The account manager comes from the contact's "Account Manager" user property
                    ' rather than from a built-in field.
                    tempbody = Replace(NewItem2.HTMLBody, "%ACCOUNTMANAGER%", objAcctContact2.UserProperties("Account Manager").Value)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%COMPANY%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%COMPANY%", objAcctContact2.CompanyName)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%TITLE%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%TITLE%", objAcctContact2.Title)
                    NewItem2.HTMLBody = tempbody
                End If
            Else


                ' Without a contact both name tokens fall back to the whole To string, separators
                ' included. The other contact tokens are left in the body unchanged.
                If InStr(NewItem2.HTMLBody, "%LASTNAME%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%LASTNAME%", NewItem2.To)
                    NewItem2.HTMLBody = tempbody
                End If
                If InStr(NewItem2.HTMLBody, "%FIRSTNAME%") > 0 Then
                    Dim tempbody As String
                    tempbody = Replace(NewItem2.HTMLBody, "%FIRSTNAME%", NewItem2.To)
                    NewItem2.HTMLBody = tempbody
                End If

            End If

            ' The sender tokens are filled from the registry whether or not a contact was found. A
            ' missing registry value replaces the token with an empty string.
            If InStr(NewItem2.HTMLBody, "%MYPHONE%") > 0 Then
                Dim tempbody As String
                tempbody = Replace(NewItem2.HTMLBody, "%MYPHONE%", Convert.ToString(regKey.GetValue("UserPhoneOffice")))
                NewItem2.HTMLBody = tempbody
            End If
            If InStr(NewItem2.HTMLBody, "%MYMOBILE%") > 0 Then
                Dim tempbody As String
                tempbody = Replace(NewItem2.HTMLBody, "%MYMOBILE%", Convert.ToString(regKey.GetValue("UserPhoneCell")))
                NewItem2.HTMLBody = tempbody
            End If
            If InStr(NewItem2.HTMLBody, "%MYEMAIL%") > 0 Then
                Dim tempbody As String
                tempbody = Replace(NewItem2.HTMLBody, "%MYEMAIL%", Convert.ToString(regKey.GetValue("UserEmail1")))
                NewItem2.HTMLBody = tempbody
            End If
            If InStr(NewItem2.HTMLBody, "%MYSALUTATION%") > 0 Then
                Dim tempbody As String
                tempbody = Replace(NewItem2.HTMLBody, "%MYSALUTATION%", Convert.ToString(regKey.GetValue("UserSalutation")))
                NewItem2.HTMLBody = tempbody
            End If
            If InStr(NewItem2.HTMLBody, "%MYCLOSING%") > 0 Then
                Dim tempbody As String
                tempbody = Replace(NewItem2.HTMLBody, "%MYCLOSING%", Convert.ToString(regKey.GetValue("UserClosing")))
                NewItem2.HTMLBody = tempbody
            End If
            ' %ME% becomes a block of the sender's registry values, each followed by Chr(11) only
            ' when it is not empty. With closing "Thanks", user name "A" and every other value
            ' empty, the block is "Thanks" & Chr(11) & "A" & Chr(11). At the first test mystring
            ' holds only the closing, so it checks the closing itself.
            If InStr(NewItem2.HTMLBody, "%ME%") > 0 Then
                Dim mystring As String
                Dim tempbody As String
                mystring = Convert.ToString(regKey.GetValue("UserClosing"))
                If mystring <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserName"))
                If Convert.ToString(regKey.GetValue("UserName")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserCompanyAddress"))
                If Convert.ToString(regKey.GetValue("UserCompanyAddress")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserCompanyAddress2"))
                If Convert.ToString(regKey.GetValue("UserCompanyAddress2")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserCompanyAddress3"))
                If Convert.ToString(regKey.GetValue("UserCompanyAddress3")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserPhoneOffice"))
                If Convert.ToString(regKey.GetValue("UserPhoneOffice")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserPhoneCell"))
                If Convert.ToString(regKey.GetValue("UserPhoneCell")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                mystring = mystring & Convert.ToString(regKey.GetValue("UserEmail1"))
                If Convert.ToString(regKey.GetValue("UserEmail1")) <> "" Then
                    mystring = mystring & Chr(11)
                End If
                tempbody = Replace(NewItem2.HTMLBody, "%ME%", mystring)
                NewItem2.HTMLBody = tempbody
            End If


            ' Receipt requests are only ever turned on here. An unchecked box leaves the value
            ' that came from the template.
            If ReadReceipt.Checked = True Then
                NewItem2.ReadReceiptRequested = True
            End If


            If DeliveryReceipt.Checked = True Then
                NewItem2.OriginatorDeliveryReportRequested = True
            End If

            ' Column 1's formatted text is assigned as the deferred delivery time, so a sent
            ' message is held until the row's date.
            NewItem2.DeferredDeliveryTime = TemplatesView.Rows(i).Cells(1).FormattedValue

            ' The wait window is closed before the message is shown, so it does not stay on screen
            ' over the message.
            child.Hide()
            child.Close()
            child.Dispose()
            ' With OpenEmails checked each message is left open for the user to review. Otherwise
            ' it is sent at once, one per row.
            If OpenEmails.Checked = True Then
                NewItem2.Display()

            Else
                NewItem2.Send()
            End If
        Next


        Me.Hide()

' Shared exit for the normal end, a missing campaign and a missing template. It drops the COM
' references and closes the form.
done:

        objOlok = Nothing
        objMail = Nothing
        Marshal.ReleaseComObject(objMail)
        objSafeMailItem = Nothing
        objFolder = Nothing
        objPost = Nothing
        objItem = Nothing
        mySafeMailItem = Nothing
        myMailItem = Nothing
        msgObj = Nothing
        Me.Close()
        Me.Dispose()
        Exit Sub

' Reached through Resume done to the same cleanup. The message repeats the invalid-template text
' whatever the error was.
Error_Handler:
        MsgBox("Error: " & Err.Number & " - " & Err.Description & Chr(13) & "The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
        Resume done

    End Sub
    ''' <summary>
    ''' Schedules the campaign as tasks instead of sending mail. After an optional date check and a
    ''' campaign check, it reads the open contact. It stops quietly if that contact has no email
    ''' address, and otherwise records the campaign in the contact's notes. For each grid row it
    ''' saves a custom task in Global Tasks that carries the contact's fields, the row's subject and
    ''' date, and the checkbox choices. At the end it shows the optional follow-up task and confirms
    ''' the schedule.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim objMail As PostItem
        Dim objPost As Object
        Dim objFolder As MAPIFolder
        Dim objItem As Object
        Dim objPostNew As PostItem
        Dim newtemplatename As String
        Dim objAcctHelp As Object
        Dim objGroup As Object
        Dim mailitem1 As Object
        Dim sendto As String = ""
        Dim wdDoc As Microsoft.Office.Interop.Word.Document
        Dim i As Integer
        ' From here on, any failing statement but the Global Tasks lookup and the task save below
        ' is skipped and execution continues with the next one.
        On Error Resume Next
        ' Only a recurring campaign asks for confirmation. Any answer other than Yes leaves before
        ' anything is read or changed.
        If RecurringCampaign.Checked Then
            Select Case MsgBox("Are all dates correct?", vbYesNo, "JalviLin")
                Case vbYes
                Case Else
                    Exit Sub
            End Select
        End If


        Dim regKey As RegistryKey

        ' Same registry source as the other handlers. The folder IDs found here locate Global
        ' Tasks further down.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        'assign field value
        Dim myAccountProfileFolder As String
        Dim myAccountProfileStore As String
        Dim myUserName As String
        Dim myAppdataSOFolder As String

        myAccountProfileFolder = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        myAccountProfileStore = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        myUserName = Convert.ToString(regKey.GetValue("UserName"))
        myAppdataSOFolder = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"
        Dim campaignName As String = ComboBox1.Text
        ' An empty campaign goes to done, which closes the form without creating anything.
        If campaignName = "" Then
            MsgBox("An invalid Campaign was selected.  Please select a valid Campaign and try again.", MsgBoxStyle.Information, "JalviLin")
            GoTo done
        End If
        Dim objThisContact As ContactItem
        ' The open item is taken as a contact. Every task below copies its company, name and user
        ' properties.
        objThisContact = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem
        ' A contact whose first email address is Nothing or empty ends the handler here, with no
        ' message and with the form still open.
        If TypeName(objThisContact.Email1Address) = "Nothing" Then
            Exit Sub
        Else
            If objThisContact.Email1Address = "" Then
                Exit Sub
            End If
        End If
        Dim objTaskLogMessage As TaskItem
        ' The follow-up task is always created but is only filled and displayed when AddaTask is
        ' checked. Its due date is rewritten on every loop pass, so it ends with the last row's
        ' date.
        objTaskLogMessage = Globals.JalviLin_AddIn.Application.CreateItem(OlItemType.olTaskItem)
        If AddaTask.Checked = True Then
            Dim objTaskContact As ContactItem
            objTaskContact = objThisContact

            objTaskLogMessage.UserProperties.Add("Account Name", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("AccountID", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("Contact Name", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("ContactID", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("Alignment", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties.Add("TaskID", OlUserPropertyType.olText)
            objTaskLogMessage.UserProperties("Account Name").Value = objTaskContact.CompanyName
            objTaskLogMessage.UserProperties("AccountID").Value = objTaskContact.UserProperties("AccountID").Value
            objTaskLogMessage.UserProperties("ContactID").Value = objTaskContact.UserProperties("ContactID").Value
            objTaskLogMessage.UserProperties("Alignment").Value = objTaskContact.UserProperties("Alignment").Value
            objTaskLogMessage.UserProperties("Contact Name").Value = objTaskContact.FirstName & " " & objTaskContact.LastName
            objTaskLogMessage.UserProperties("TaskID").Value = Mapping.GenerateID()

            objTaskLogMessage.Subject = "Follow Up on Campaign - " & campaignName

            objTaskContact = Nothing
        End If
        ' MessageClass is read through CObj late-bound. Any class containing "IPM.Contact" gets
        ' the history line.
        If InStr(CObj(objThisContact).MessageClass, "IPM.Contact") > 0 Then
            ' The new line is put in front of the existing notes, so the newest campaign entry is
            ' at the top and older entries stay below it.
            objThisContact.Body = Now & " Email Campaign '" & ComboBox1.SelectedItem & "' was scheduled. " & Now & newtemplatename & Chr(13) & objThisContact.Body
            objThisContact.Save()
        End If
        ' The stored folder and store IDs locate the profile folder. Tasks go to the Global Tasks
        ' folder beside it, under the same parent; without it the run goes to Error_Handler.
        objFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(myAccountProfileFolder, myAccountProfileStore)

        Dim rootfolder As Folder
        On Error GoTo Error_Handler
        rootfolder = objFolder.Parent
        rootfolder = rootfolder.Folders("Global Tasks")
        On Error Resume Next

        i = 0
        ' Same bound as in oldcampaignclick, so the grid's final row is left out. One task is
        ' saved for each row visited.
        For i = 0 To TemplatesView.RowCount - 2
            ' Each task is created directly in Global Tasks with the custom task message class.
            ' The user properties written next are looked up by name on that item.
            Dim op As TaskItem = rootfolder.Items.Add("IPM.Task.JalviLinTask")
            ' Any of these copies that fails, for example for a property the contact does not
            ' have, is skipped under On Error Resume Next, and the task is still saved.
            op.UserProperties("Account Name").Value = objThisContact.CompanyName
            op.UserProperties("AccountID").Value = objThisContact.UserProperties("AccountID").Value
            op.UserProperties("Contact Name").Value = objThisContact.FirstName & " " & objThisContact.LastName
            op.UserProperties("ContactID").Value = objThisContact.UserProperties("ContactID").Value
            op.UserProperties("Alignment").Value = objThisContact.UserProperties("Alignment").Value
            op.UserProperties("Account Manager").Value = objThisContact.UserProperties("Account Manager").Value
            op.UserProperties("Team").Value = objThisContact.UserProperties("Team").Value
            ' Grid columns as filled by the preview: 0 is the template subject, 1 the date, and 3
            ' the RecordType that goes into BillingInformation. The date is both start and due
            ' date.
            op.Subject = TemplatesView.Rows(i).Cells(0).Value
            op.StartDate = TemplatesView.Rows(i).Cells(1).Value
            op.DueDate = (TemplatesView.Rows(i).Cells(1).Value)
            objTaskLogMessage.DueDate = TemplatesView.Rows(i).Cells(1).Value
            op.Mileage = ComboBox1.Text
            op.BillingInformation = TemplatesView.Rows(i).Cells(3).Value
            ' The checkbox choices are carried on the task in these fields. Inquiry ID marks a read
            ' receipt, Inquiry Name marks a delivery receipt, ReminderPlaySound marks opening for
            ' manual approval, and Mileage holds the campaign name.
            If ReadReceipt.Checked = True Then
                op.UserProperties("Inquiry ID").Value = "True"

            End If

            If DeliveryReceipt.Checked = True Then
                op.UserProperties("Inquiry Name").Value = "True"

            End If
            If OpenEmails.Checked = True Then
                op.ReminderPlaySound = True

            Else
                op.ReminderPlaySound = False
            End If
            ' A recurring campaign gives every task the same repeat type from RecurringType. It
            ' starts on the row's date and has no end date.
            If Me.RecurringCampaign.Checked Then

                Dim objRptPattern As Outlook.RecurrencePattern
                objRptPattern = op.GetRecurrencePattern


                ' Text that matches none of the four cases leaves the pattern's default recurrence
                ' type in place.
                Select Case RecurringType.Text
                    Case "Daily"
                        objRptPattern.RecurrenceType = OlRecurrenceType.olRecursDaily
                    Case "Weekly"
                        objRptPattern.RecurrenceType = OlRecurrenceType.olRecursWeekly
                    Case "Monthly"
                        objRptPattern.RecurrenceType = OlRecurrenceType.olRecursMonthly
                    Case "Yearly"
                        objRptPattern.RecurrenceType = OlRecurrenceType.olRecursYearly
                End Select

                objRptPattern.PatternStartDate = TemplatesView.Rows(i).Cells(1).Value
                objRptPattern.NoEndDate = True
            End If
            ' A task that cannot be saved goes to Error_Handler, not on to the message that the
            ' campaign is scheduled.
            On Error GoTo Error_Handler
            op.Save()
            On Error Resume Next
            op = Nothing


        Next

        ' All tasks are saved before the follow-up task is shown, so it shows the last row's due
        ' date.
        Me.Hide()
        If AddaTask.Checked = True Then

            objTaskLogMessage.Display()
        End If

        ' Runs once per scheduled campaign, after every task is saved and before the confirmation
        ' message.
        Mapping.CheckforSalesWorkflow()
        MsgBox("Campaign " & ComboBox1.Text & " Scheduled", MsgBoxStyle.OkOnly, "JalviLin")
' Shared exit. It releases the references and closes the form, also after Error_Handler resumes
' here.
done:
        objPost = Nothing
        objMail = Nothing
        objGroup = Nothing
        objFolder = Nothing
        objTaskLogMessage = Nothing
        objItem = Nothing
        objThisContact = Nothing
        objAcctHelp = Nothing
        objPostNew = Nothing
        mailitem1 = Nothing

        Me.Hide()
        Me.Close()
        Me.Dispose()
        Exit Sub
Error_Handler:
        ' The message always carries the invalid-template text, whether the Global Tasks lookup or
        ' a task save failed.
        MsgBox("Error:  " & Err.Number & " - " & Err.Description & Chr(13) & "The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "JalviLin")
        Resume done
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the chosen campaign. Templates come from Drop Downs, restricted to the
    ''' campaign's product group and sorted by Other. Subjects that name a birthday, anniversary or
    ''' listed holiday get that day's date at 8:00 AM. Every other row is spaced from today by the
    ''' cbSpacing interval.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        On Error Resume Next

        ' The grid is emptied first, so changing the campaign replaces the rows instead of adding
        ' to them.
        TemplatesView.Rows.Clear()

        Dim regKey As RegistryKey

        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim myAccountProfileFolder As String = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim myAccountProfileStore As String = Convert.ToString(regKey.GetValue("JalviLinStoreID"))

        Dim objFolder As MAPIFolder
        objFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(myAccountProfileFolder, myAccountProfileStore)

        Dim objPost2 As Outlook.Items
        ' Only Email Blast, Task and Appointment records of this product group are kept. With
        ' campaign "Spring" the group test reads [Product Group] ='Spring', and quotes in the name
        ' are doubled.
        objPost2 = objFolder.Folders("Drop Downs").Items.Restrict("([RecordType] = 'Email Blast' Or [RecordType] = 'Task' Or [RecordType] = 'Appointment') AND [Product Group] ='" & Replace(ComboBox1.Text, "'", "''") & "'")

        ' Sorting by Other sets the row order, and with it which rows get the larger spacing
        ' offsets.
        objPost2.Sort("Other")

        Dim mitem As PostItem

        Dim strContactFlag As String = ""


        TemplatesView.ClearSelection()

        Dim linecnt As Integer
        linecnt = 1

        ' Day offset from today for the next row that has no fixed date. It grows only when such a
        ' row is added.
        Dim temp As Integer = 0

        Dim objItem As ContactItem

        Dim checkdate As DateTime
        checkdate = DateAdd(DateInterval.Day, temp, Now)
        Dim mydatechanged As Boolean
        mydatechanged = False
        Dim myyear As String = Year(Now)

        Dim strDayOf As String
        Dim strMonthOf As String

        For Each mitem In objPost2
            mydatechanged = False

            ' The subject is uppercased, so any letter case of "birthday" matches. The day and
            ' month come from the open contact's Birthday.
            If InStr(UCase(mitem.Subject), "BIRTHDAY") Then
                objItem = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem
                strDayOf = objItem.Birthday.Day
                strMonthOf = objItem.Birthday.Month
                ' A 4501 year only shows a message. The loop goes on and still builds a date from
                ' that Birthday's day and month.
                If objItem.Birthday.Year = "4501" Then
                    MsgBox("Please Enter a Birthday", MsgBoxStyle.OkOnly, "JalviLin")
                End If
                ' The string is built month first ("M/d/yyyy 8:00 AM"), and Date.Parse reads it with
                ' the invariant culture's month-first order.
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear & " 8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Anniversary") Then
                objItem = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem
                strDayOf = objItem.Anniversary.Day
                strMonthOf = objItem.Anniversary.Month
                ' + binds tighter than &, so myyear + 1 is summed before joining and gives next
                ' year's number. This provisional date is replaced by the month test further down.
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If

            ' Each of these tests is a separate If, so when a subject contains more than one
            ' keyword, the last match sets the month and day. A subject with both "Christmas" and
            ' "New Year's" gets 12/27.
            If InStr(mitem.Subject, "July 4th") Then
                strDayOf = "01"
                strMonthOf = "07"

                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "4th of July") Then
                strDayOf = "01"
                strMonthOf = "07"

                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Independence Day") Then
                strDayOf = "01"
                strMonthOf = "07"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Thanksgiving") Then
                strDayOf = "20"
                strMonthOf = "11"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Christmas") Then
                strDayOf = "20"
                strMonthOf = "12"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Hanukka") Then
                strDayOf = "01"
                strMonthOf = "12"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Memorial Day") Then

                strDayOf = "23"
                strMonthOf = "05"

                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Labor Day") Then
                strDayOf = "01"
                strMonthOf = "09"

                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "New Year's") Then
                strDayOf = "27"
                strMonthOf = "12"

                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Halloween") Then
                strDayOf = "25"
                strMonthOf = "10"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Columbus Day") Then

                strDayOf = "05"
                strMonthOf = "10"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Veterans Day") Then
                strDayOf = "06"
                strMonthOf = "11"

                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "President’s Day") Then
                strDayOf = "18"
                strMonthOf = "02"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If
            If InStr(mitem.Subject, "Martin Luther King") Then
                strDayOf = "14"
                strMonthOf = "01"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If

            If InStr(mitem.Subject, "Juneteenth") Then
                strDayOf = "14"
                strMonthOf = "06"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
                mydatechanged = True
            End If

            ' For a row that got a fixed date above, this recomputes it from strMonthOf and strDayOf
            ' alone, at 8:00 AM. A date already past this year goes to next year, and any other
            ' date goes to this year. strMonthOf is a string, so VB converts it for the numeric
            ' comparison. For example, in March a December date lands this December and a January
            ' date lands next January.
            If mydatechanged = True Then
                ' When the fixed day is today, the day test is not less, so the date stays this
                ' year. On 20 December a Christmas row (12/20) lands today at 8:00 AM, while on 21
                ' December it moves to next year.
                If strMonthOf < Now.Month Or (strMonthOf = Now.Month And strDayOf < Now.Day) Then
                    checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear & " 8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
            linecnt = linecnt + 1
            ' Rows without a fixed date take today plus the current offset, and the offset then
            ' grows. With Weekly spacing, three such rows get today, today + 7 and today + 14
            ' days. Fixed-date rows leave the offset unchanged.
            If mydatechanged = False Then

                checkdate = DateAdd(DateInterval.Day, temp, Now)

                Select Case cbSpacing.Text
                    Case Is = "Weekly"
                        temp = temp + 7
                    Case Is = "Monthly"
                        temp = temp + 30
                    Case Is = "Quarterly"
                        temp = temp + 90
                End Select


            End If
            ' Row columns are subject, date, the Other property and the RecordType property.
            ' Button1_Click and oldcampaignclick read them by these positions.
            TemplatesView.Rows.Add(mitem.Subject, checkdate, mitem.UserProperties("Other").Value, mitem.UserProperties("RecordType").Value)
        Next
        ' Under Mono the editor (EditOnEnter) reopens on row 0 empty after the refill; it takes the cell's text.
        TemplatesView.RefreshEdit()

    End Sub

    ''' <summary>
    ''' Cancel closes the dialog without creating tasks or messages.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the campaign list with each distinct non-empty Product Group found on Email Blast
    ''' records in Drop Downs, in sorted order, after any entries the list already holds.
    ''' </summary>
    Private Sub EmailCampaign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error Resume Next
        Dim regKey As RegistryKey
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim myAccountProfileFolder As String = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim myAccountProfileStore As String = Convert.ToString(regKey.GetValue("JalviLinStoreID"))

        Dim objFolder As MAPIFolder
        objFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(myAccountProfileFolder, myAccountProfileStore)


        Dim objPost2 As Outlook.Items
        Dim restrictterm As String = ""

        ' The > '' test leaves out records whose product group is empty.
        restrictterm = "[RecordType] = 'Email Blast' AND [Product Group] > ''"

        objPost2 = objFolder.Folders("Drop Downs").Items.Restrict(restrictterm)

        objPost2.Sort("Product Group")

        Dim mitem As PostItem


        Dim combostring As String = ""
        Dim tempcheck As Object()
        Dim SortedListtemp As New SortedList(Of String, String)
        Dim found1 As Boolean
        For Each mitem In objPost2
            found1 = False
            ' The property value is taken as an array, and its first element is the group name
            ' used below.
            tempcheck = mitem.UserProperties("Product Group").Value
            ' A group already in the combo box is not added again. The found1 test checks every
            ' existing entry.
            If ComboBox1.Items.Count Then
                For z = 0 To ComboBox1.Items.Count - 1
                    If tempcheck(0) = ComboBox1.Items(z) Then
                        found1 = True
                    End If
                Next
            End If
            If found1 = True Then
                found1 = False
            Else

                ' SortedList.Add throws on a key it already has, and that statement is skipped
                ' under On Error Resume Next, so records sharing a group add it once.
                SortedListtemp.Add(tempcheck(0), "")
            End If
            combostring = tempcheck(0)
        Next
        ' Keys come out in the SortedList's sort order, so the new campaigns are appended
        ' alphabetically.
        For n = 0 To SortedListtemp.Count - 1
            ComboBox1.Items.Add(SortedListtemp.Keys(n))
        Next

    End Sub

    ''' <summary>
    ''' Clearing the selection keeps a grid row from staying highlighted while the user picks a
    ''' campaign.
    ''' </summary>
    Private Sub ComboBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.Click

        TemplatesView.ClearSelection()
    End Sub

    Private Sub ComboBox1_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles ComboBox1.HelpRequested

    End Sub

    Private Sub TemplatesView_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles TemplatesView.CellContentClick

    End Sub

    Private Sub ReadReceipt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadReceipt.CheckedChanged

    End Sub

    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecurringType.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' RecurringType is shown only for a recurring campaign. Button1_Click reads its text only in
    ''' that case.
    ''' </summary>
    Private Sub RecurringCampaign_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecurringCampaign.CheckedChanged
        On Error Resume Next
        If RecurringCampaign.Checked = True Then
            RecurringType.Visible = True
        Else
            RecurringType.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' A spacing change rebuilds the grid only once a campaign is chosen, because the rows depend
    ''' on ComboBox1's product group.
    ''' </summary>
    Private Sub cbSpacing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSpacing.SelectedIndexChanged
        On Error Resume Next
        If ComboBox1.Text <> "" Then
            setdates(cbSpacing.Text)
        End If
        donotsetdates = False
    End Sub
    ''' <summary>
    ''' Rebuilds the grid like ComboBox1_SelectedIndexChanged, with the spacing text passed in as
    ''' cbSpacing. Rows are marked as fixed-date by a non-empty strMonthOf instead of a flag, and
    ''' the offset grows after every row, fixed or not. With Weekly and the rows plain, Christmas,
    ''' plain, the third row lands at today + 14 days here, but at today + 7 in the preview.
    ''' </summary>
    Private Sub setdates(ByVal cbSpacing)
        On Error Resume Next

        TemplatesView.Rows.Clear()

        Dim regKey As RegistryKey

        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        Dim myAccountProfileFolder As String = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim myAccountProfileStore As String = Convert.ToString(regKey.GetValue("JalviLinStoreID"))

        Dim objFolder As MAPIFolder
        objFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(myAccountProfileFolder, myAccountProfileStore)
        Dim objPost2 As Outlook.Items
        objPost2 = objFolder.Folders("Drop Downs").Items.Restrict("([RecordType] = 'Email Blast' Or [RecordType] = 'Task' Or [RecordType] = 'Appointment') AND [Product Group] ='" & Replace(ComboBox1.Text, "'", "''") & "'")
        objPost2.Sort("Other")
        Dim mitem As PostItem
        Dim strContactFlag As String = ""
        TemplatesView.ClearSelection()
        Dim linecnt As Integer
        linecnt = 1
        Dim temp As Integer = 0
        Dim objItem As ContactItem
        Dim checkdate As DateTime
        checkdate = DateAdd(DateInterval.Day, temp, Now)
        Dim strDayOf As String
        Dim strMonthOf As String
        Dim myyear As String = Year(Now)
        For Each mitem In objPost2
            ' Both parts are cleared for each template, so a month from an earlier row cannot make
            ' this row look fixed.
            strDayOf = ""
            strMonthOf = ""
            If InStr(UCase(mitem.Subject), "BIRTHDAY") Then
                objItem = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem
                strDayOf = objItem.Birthday.Day
                strMonthOf = objItem.Birthday.Month
                If objItem.Birthday.Year = "4501" Then
                    MsgBox("Please Enter a Birthday", MsgBoxStyle.OkOnly, "JalviLin")
                End If
                ' This parse uses the current culture and this year, but it is overwritten below
                ' by the invariant-culture date, just like the holiday dates.
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Anniversary") Then
                objItem = Globals.JalviLin_AddIn.Application.ActiveInspector().CurrentItem
                strDayOf = objItem.Anniversary.Day
                strMonthOf = objItem.Anniversary.Month
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "July 4th") Then
                strDayOf = "01"
                strMonthOf = "07"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "4th of July") Then
                strDayOf = "01"
                strMonthOf = "07"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Independence Day") Then
                strDayOf = "01"
                strMonthOf = "07"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Thanksgiving") Then
                strDayOf = "20"
                strMonthOf = "11"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Christmas") Then
                strDayOf = "20"
                strMonthOf = "12"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Hanukka") Then
                strDayOf = "01"
                strMonthOf = "12"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Memorial Day") Then
                strDayOf = "23"
                strMonthOf = "05"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Labor Day") Then
                strDayOf = "01"
                strMonthOf = "09"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "New Year's") Then
                strDayOf = "27"
                strMonthOf = "12"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Halloween") Then
                strDayOf = "25"
                strMonthOf = "10"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Columbus Day") Then
                strDayOf = "05"
                strMonthOf = "10"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Veterans Day") Then
                strDayOf = "06"
                strMonthOf = "11"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "President’s Day") Then
                strDayOf = "18"
                strMonthOf = "02"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Martin Luther King") Then
                strDayOf = "14"
                strMonthOf = "01"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            If InStr(mitem.Subject, "Juneteenth") Then
                strDayOf = "14"
                strMonthOf = "06"
                checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM")
            End If
            ' Same rule as the preview loop. For a row with a fixed date, the date set above is
            ' replaced by one built only from month and day: a date already past this year goes to
            ' next year, otherwise this year.
            If strMonthOf <> "" Then
                If strMonthOf < Now.Month Or (strMonthOf = Now.Month And strDayOf < Now.Day) Then
                    checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear + 1 & " 8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    checkdate = Date.Parse(strMonthOf & "/" & strDayOf & "/" & myyear & " 8:00 AM", System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If
            ' The row is added with checkdate as it stands. For a plain row that is the offset
            ' worked out at the end of the previous pass, or today for the first row.
            TemplatesView.Rows.Add(mitem.Subject, checkdate, mitem.UserProperties("Other").Value, mitem.UserProperties("RecordType").Value)
            linecnt = linecnt + 1

            ' Spacing grows after the row has been added. The next row's date is set again by the
            ' month test above only when it has a fixed date.
            Select Case cbSpacing


                Case Is = "Weekly"
                    ' The passed-in text is matched, not the control. Any other value, such as an
                    ' empty string, leaves the offset at 0, so every plain row gets today.
                    temp = temp + 7
                Case Is = "Monthly"
                    temp = temp + 30
                Case Is = "Quarterly"
                    temp = temp + 90

            End Select
            ' The next row's default date is computed here from the grown offset, before that
            ' row's subject is checked.
            checkdate = DateAdd(DateInterval.Day, temp, Now)

        Next
        ' Under Mono the editor (EditOnEnter) reopens on row 0 empty after the refill; it takes the cell's text.
        TemplatesView.RefreshEdit()
    End Sub

    Private Sub cbSpacing_StyleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSpacing.StyleChanged

    End Sub
End Class
