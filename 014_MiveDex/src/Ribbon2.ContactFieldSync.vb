' Keeps pairs of Outlook contacts in step, copies contacts between folders, reads a contact's
' identifier, and opens items by voice command, all as parts of the Ribbon2 class.
' CheckContactFields compares two contacts field by field, copies each differing value from the
' more recently modified contact onto the other, and saves that one contact once. CopyItem
' duplicates a contact, moves the duplicate to a destination folder and sets its message class
' from that folder. The speech handler turns a recognized phrase into a subject search over the
' class's VoiceHostFolder and displays every match. Every method runs under On Error Resume Next,
' so a failing step is passed over rather than stopping the method.
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Interop.Word
Imports System.Net.Mail
Imports System.Runtime.InteropServices.Marshal

Partial Public Class Ribbon2

    ''' <summary>
    ''' Returns True when at least one listed field differs between the two contacts, whether or not
    ''' the save succeeds. Differing values always flow from the newer contact to the older one, and
    ''' only the older one is ever saved.
    ''' </summary>
    Public Function CheckContactFields(ByVal Item As Outlook.ContactItem, ByVal MyItem As Outlook.ContactItem) As Boolean
        Dim IsChanged As Boolean = False
        Dim NotUpdated As String
        Dim ChangeField As String = ""
        Dim olderItem As Outlook.ContactItem = Nothing
        Dim newerItem As Outlook.ContactItem = Nothing
        Dim tempitem As Object
        Dim tempmyitem As Object
        ' From here on, a runtime error in any field read, write or save sends execution to the
        ' next statement instead of out of the function, so one unreadable field does not stop the
        ' others from being compared.
        On Error Resume Next
        'First Determine which contact item is newer and reverse if necessary

        If Item.LastModificationTime > MyItem.LastModificationTime Then
            olderItem = MyItem
            newerItem = Item
        Else
            olderItem = Item
            newerItem = MyItem
        End If
        ' The result starts as False, so both early exits below report that nothing changed.
        CheckContactFields = False
        ' TypeName returns "Nothing" for a null reference, which is how a missing contact is
        ' detected here.
        If TypeName(Item) = "Nothing" Then Exit Function
        If TypeName(MyItem) = "Nothing" Then Exit Function

        IsChanged = False

        tempitem = CreateObject("SalesOutlookOMG.SafeContactItem")
        tempitem.Item = Item
        tempmyitem = CreateObject("SalesOutlookOMG.SafeContactItem")
        tempmyitem.Item = MyItem


        NotUpdated = 30
        ' The comparison is always Item against MyItem, but the write direction comes from olderItem
        ' and newerItem above. Only Item's side is tested for Nothing.
        If TypeName(Item.Email1Address) <> "Nothing" Then
            ' Because <> gives the same answer in either order, comparing Item with MyItem finds
            ' the same differences whichever of the two is newer.
            If Item.Email1Address <> MyItem.Email1Address Then
                IsChanged = True
                ' ChangeField collects labels only for the three e-mail slots. If all three differ
                ' it ends as "Email1  Email2 Email 3", with two spaces after Email1 because that
                ' label carries a trailing space and the next one a leading space.
                ChangeField = "Email1 "
                ' The write changes only the in-memory older contact. Nothing reaches the store
                ' until the single Save after the last field.
                olderItem.Email1Address = newerItem.Email1Address
            End If
        End If

        If TypeName(Item.Email2Address) <> "Nothing" Then
            If Item.Email2Address <> MyItem.Email2Address Then
                IsChanged = True
                ChangeField = ChangeField & " Email2"
                olderItem.Email2Address = newerItem.Email2Address
            End If
        End If
        If TypeName(Item.Email3Address) <> "Nothing" Then
            If Item.Email3Address <> MyItem.Email3Address Then
                IsChanged = True
                ChangeField = ChangeField & " Email 3"
                olderItem.Email3Address = newerItem.Email3Address
            End If
        End If
        ' Anniversary holds a date, so any difference in the stored date and time counts as a
        ' change.
        If TypeName(Item.Anniversary) <> "Nothing" Then
            If Item.Anniversary <> MyItem.Anniversary Then
                IsChanged = True
                olderItem.Anniversary = newerItem.Anniversary
            End If
        End If

        If TypeName(Item.AssistantName) <> "Nothing" Then
            If Item.AssistantName <> MyItem.AssistantName Then
                IsChanged = True
                olderItem.AssistantName = newerItem.AssistantName
            End If
        End If


        ' Telephone numbers are compared as raw strings, so the same number written as "(555)
        ' 0100" on one side and "555-0100" on the other counts as a difference, and the newer
        ' formatting is copied across.
        If TypeName(Item.BusinessTelephoneNumber) <> "Nothing" Then
            If Item.BusinessTelephoneNumber <> MyItem.BusinessTelephoneNumber Then
                IsChanged = True
                olderItem.BusinessTelephoneNumber = newerItem.BusinessTelephoneNumber
            End If
        End If
        ' Each part of an address is compared and copied on its own, so an older contact can end
        ' up with a street from one side and a city from the other only if the newer contact holds
        ' exactly those values.
        If TypeName(Item.BusinessAddressCity) <> "Nothing" Then
            If Item.BusinessAddressCity <> MyItem.BusinessAddressCity Then
                IsChanged = True
                olderItem.BusinessAddressCity = newerItem.BusinessAddressCity
            End If
        End If
        If TypeName(Item.BusinessAddressCountry) <> "Nothing" Then
            If Item.BusinessAddressCountry <> MyItem.BusinessAddressCountry Then
                IsChanged = True
                olderItem.BusinessAddressCountry = newerItem.BusinessAddressCountry
            End If
        End If
        If TypeName(Item.BusinessAddressPostalCode) <> "Nothing" Then
            If Item.BusinessAddressPostalCode <> MyItem.BusinessAddressPostalCode Then
                IsChanged = True
                olderItem.BusinessAddressPostalCode = newerItem.BusinessAddressPostalCode
            End If
        End If

        If TypeName(Item.BusinessAddressPostOfficeBox) <> "Nothing" Then
            If Item.BusinessAddressPostOfficeBox <> MyItem.BusinessAddressPostOfficeBox Then
                IsChanged = True
                olderItem.BusinessAddressPostOfficeBox = newerItem.BusinessAddressPostOfficeBox
            End If
        End If
        If TypeName(Item.BusinessAddressState) <> "Nothing" Then
            If Item.BusinessAddressState <> MyItem.BusinessAddressState Then
                IsChanged = True
                olderItem.BusinessAddressState = newerItem.BusinessAddressState
            End If
        End If
        If TypeName(Item.BusinessAddressStreet) <> "Nothing" Then
            If Item.BusinessAddressStreet <> MyItem.BusinessAddressStreet Then
                IsChanged = True
                olderItem.BusinessAddressStreet = newerItem.BusinessAddressStreet
            End If
        End If
        If TypeName(Item.BusinessFaxNumber) <> "Nothing" Then
            If Item.BusinessFaxNumber <> MyItem.BusinessFaxNumber Then
                IsChanged = True
                olderItem.BusinessFaxNumber = newerItem.BusinessFaxNumber
            End If
        End If
        If TypeName(Item.MobileTelephoneNumber) <> "Nothing" Then
            If Item.MobileTelephoneNumber <> MyItem.MobileTelephoneNumber Then
                IsChanged = True
                olderItem.MobileTelephoneNumber = newerItem.MobileTelephoneNumber
            End If
        End If
        If TypeName(Item.Business2TelephoneNumber) <> "Nothing" Then
            If Item.Business2TelephoneNumber <> MyItem.Business2TelephoneNumber Then
                IsChanged = True
                olderItem.Business2TelephoneNumber = newerItem.Business2TelephoneNumber
            End If
        End If
        If TypeName(Item.CompanyName) <> "Nothing" Then
            If Item.CompanyName <> MyItem.CompanyName Then
                IsChanged = True
                olderItem.CompanyName = newerItem.CompanyName
            End If
        End If
        If TypeName(Item.Department) <> "Nothing" Then
            If Item.Department <> MyItem.Department Then
                IsChanged = True
                olderItem.Department = newerItem.Department
            End If
        End If
        ' Name parts are synchronised separately from FileAs further down, so the older contact
        ' takes whatever FileAs string the newer one holds and does not rebuild it from the copied
        ' names.
        If TypeName(Item.FirstName) <> "Nothing" Then
            If Item.FirstName <> MyItem.FirstName Then
                IsChanged = True
                olderItem.FirstName = newerItem.FirstName
            End If
        End If
        If TypeName(Item.HomeAddressStreet) <> "Nothing" Then
            If Item.HomeAddressStreet <> MyItem.HomeAddressStreet Then
                IsChanged = True
                olderItem.HomeAddressStreet = newerItem.HomeAddressStreet
            End If
        End If
        If TypeName(Item.HomeAddressCity) <> "Nothing" Then
            If Item.HomeAddressCity <> MyItem.HomeAddressCity Then
                IsChanged = True
                olderItem.HomeAddressCity = newerItem.HomeAddressCity
            End If
        End If
        If TypeName(Item.HomeAddressState) <> "Nothing" Then
            If Item.HomeAddressState <> MyItem.HomeAddressState Then
                IsChanged = True
                olderItem.HomeAddressState = newerItem.HomeAddressState
            End If
        End If
        If TypeName(Item.HomeAddressPostalCode) <> "Nothing" Then
            If Item.HomeAddressPostalCode <> MyItem.HomeAddressPostalCode Then
                IsChanged = True
                olderItem.HomeAddressPostalCode = newerItem.HomeAddressPostalCode
            End If
        End If
        If TypeName(Item.HomeAddressCountry) <> "Nothing" Then
            If Item.HomeAddressCountry <> MyItem.HomeAddressCountry Then
                IsChanged = True
                olderItem.HomeAddressCountry = newerItem.HomeAddressCountry
            End If
        End If
        If TypeName(Item.HomeTelephoneNumber) <> "Nothing" Then
            If Item.HomeTelephoneNumber <> MyItem.HomeTelephoneNumber Then
                IsChanged = True
                olderItem.HomeTelephoneNumber = newerItem.HomeTelephoneNumber
            End If
        End If
        If TypeName(Item.JobTitle) <> "Nothing" Then
            If Item.JobTitle <> MyItem.JobTitle Then
                IsChanged = True
                olderItem.JobTitle = newerItem.JobTitle
            End If
        End If
        If TypeName(Item.LastName) <> "Nothing" Then
            If Item.LastName <> MyItem.LastName Then
                IsChanged = True
                olderItem.LastName = newerItem.LastName
            End If
        End If
        If TypeName(Item.NickName) <> "Nothing" Then
            If Item.NickName <> MyItem.NickName Then
                IsChanged = True
                olderItem.NickName = newerItem.NickName
            End If
        End If
        If TypeName(Item.OtherAddressStreet) <> "Nothing" Then
            If Item.OtherAddressStreet <> MyItem.OtherAddressStreet Then
                IsChanged = True
                olderItem.OtherAddressStreet = newerItem.OtherAddressStreet
            End If
        End If
        If TypeName(Item.OtherAddressCity) <> "Nothing" Then
            If Item.OtherAddressCity <> MyItem.OtherAddressCity Then
                IsChanged = True
                olderItem.OtherAddressCity = newerItem.OtherAddressCity
            End If
        End If
        If TypeName(Item.OtherAddressState) <> "Nothing" Then
            If Item.OtherAddressState <> MyItem.OtherAddressState Then
                IsChanged = True
                olderItem.OtherAddressState = newerItem.OtherAddressState
            End If
        End If
        If TypeName(Item.OtherAddressPostalCode) <> "Nothing" Then
            If Item.OtherAddressPostalCode <> MyItem.OtherAddressPostalCode Then
                IsChanged = True
                olderItem.OtherAddressPostalCode = newerItem.OtherAddressPostalCode
            End If
        End If
        If TypeName(Item.OtherAddressCountry) <> "Nothing" Then
            If Item.OtherAddressCountry <> MyItem.OtherAddressCountry Then
                IsChanged = True
                olderItem.OtherAddressCountry = newerItem.OtherAddressCountry
            End If
        End If
        If TypeName(Item.MailingAddressStreet) <> "Nothing" Then
            If Item.MailingAddressStreet <> MyItem.MailingAddressStreet Then
                IsChanged = True
                olderItem.MailingAddressStreet = newerItem.MailingAddressStreet
            End If
        End If
        If TypeName(Item.MailingAddressCity) <> "Nothing" Then
            If Item.MailingAddressCity <> MyItem.MailingAddressCity Then
                IsChanged = True
                olderItem.MailingAddressCity = newerItem.MailingAddressCity
            End If
        End If
        If TypeName(Item.MailingAddressCity) <> "Nothing" Then
            If Item.MailingAddressState <> MyItem.MailingAddressState Then
                IsChanged = True
                olderItem.MailingAddressState = newerItem.MailingAddressState
            End If
        End If
        If TypeName(Item.MailingAddressPostalCode) <> "Nothing" Then
            If Item.MailingAddressPostalCode <> MyItem.MailingAddressPostalCode Then
                IsChanged = True
                olderItem.MailingAddressPostalCode = newerItem.MailingAddressPostalCode
            End If
        End If
        If TypeName(Item.MailingAddressCountry) <> "Nothing" Then
            If Item.MailingAddressCountry <> MyItem.MailingAddressCountry Then
                IsChanged = True
                olderItem.MailingAddressCountry = newerItem.MailingAddressCountry
            End If
        End If
        If TypeName(Item.Anniversary) <> "Nothing" Then
            If Item.Anniversary <> MyItem.Anniversary Then
                IsChanged = True
            End If
        End If

        If TypeName(Item.OtherTelephoneNumber) <> "Nothing" Then
            If Item.OtherTelephoneNumber <> MyItem.OtherTelephoneNumber Then
                IsChanged = True
                olderItem.OtherTelephoneNumber = newerItem.OtherTelephoneNumber
            End If
        End If

        If TypeName(Item.FileAs) <> "Nothing" Then
            If Item.FileAs <> MyItem.FileAs Then
                IsChanged = True
                olderItem.FileAs = newerItem.FileAs
            End If
        End If
        If TypeName(Item.Suffix) <> "Nothing" Then
            If Item.Suffix <> MyItem.Suffix Then
                IsChanged = True
                olderItem.Suffix = newerItem.Suffix
            End If
        End If

        ' Categories is a single delimited string of category names, so the same categories listed
        ' in a different order count as a change, and the newer contact's ordering replaces the
        ' older one's.
        If TypeName(Item.Categories) <> "Nothing" Then
            If Item.Categories <> MyItem.Categories Then
                IsChanged = True
                olderItem.Categories = newerItem.Categories
            End If
        End If

        If TypeName(Item.Spouse) <> "Nothing" Then
            If Item.Spouse <> MyItem.Spouse Then
                IsChanged = True
                olderItem.Spouse = newerItem.Spouse
            End If
        End If
        If TypeName(Item.Title) <> "Nothing" Then
            If Item.Title <> MyItem.Title Then
                IsChanged = True
                olderItem.Title = newerItem.Title
            End If

        End If

        If TypeName(Item.WebPage) <> "Nothing" Then
            If Item.WebPage <> MyItem.WebPage Then
                IsChanged = True
                olderItem.WebPage = newerItem.WebPage
            End If
        End If
        ' Clearing Err here throws away any error raised during the field comparisons, so the
        ' check after Save reports only a failure of Save itself.
        Err.Clear()
        ' When no field differs, the older contact is not saved at all.
        If IsChanged = True Then
            olderItem.Save()
        End If
        ' The message box blocks until it is dismissed, and the function still returns True
        ' afterwards because IsChanged was set before the save was attempted.
        If Err.Number <> 0 Then
            MsgBox("Contact Not Updated " & Err.Description)
        End If
        CheckContactFields = IsChanged
        tempitem = Nothing
        tempmyitem = Nothing
    End Function
    ''' <summary>
    ''' Only srcMessage is read. An account-contact item returns its ContactID user property and any
    ''' other contact returns its CustomerID. When srcMessage is Nothing, neither branch runs and
    ''' the String result stays Nothing.
    ''' </summary>
    Public Function UpdateItem(ByVal srcMessage As Object, ByVal srcStoreID As String, ByVal dstMessage As Object, ByVal dstStoreID As String) As String
        On Error Resume Next
        Dim MyContact As Outlook.ContactItem = srcMessage
        If MyContact IsNot Nothing Then
            ' The match on the message class is exact, so a custom form class with any other name
            ' takes the CustomerID branch.
            If srcMessage.MessageClass = "IPM.Contact.Account Contact" Then

                ' If the ContactID user property cannot be read, the error is passed over and the
                ' return value is left unset.
                UpdateItem = MyContact.UserProperties.Item("ContactID").Value
            Else
                UpdateItem = MyContact.CustomerID
            End If
        Else

        End If
        Dim srcMsg As Redemption.MessageItem = Nothing
        Dim dstMsg As Object = Nothing
        Dim Obj As Object = Nothing
        Dim dstMsg1 As Object = Nothing

    End Function  'UpdateItem


    ''' <summary>
    ''' Returns the EntryID of the moved copy, and the source contact itself is left in place. The
    ''' copy is first saved as a plain contact carrying ContactID in CustomerID, then moved, and
    ''' only then given the message class the destination calls for.
    ''' </summary>
    Private Function CopyItem(ByVal objSourceFolder As Outlook.MAPIFolder, ByVal objDestFolder As Outlook.MAPIFolder, ByVal mycontact As Outlook.ContactItem) As String
        On Error Resume Next
        Dim myNewContact As Outlook.ContactItem
        Dim newitem As Object
        ' The copy is saved before the move so that the message class and CustomerID written above
        ' travel with it.
        myNewContact = mycontact.Copy()
        myNewContact.MessageClass = "IPM.Contact"
        ' ContactID is read from the source contact's user properties, which turns an
        ' account-specific identifier into the standard CustomerID field of the copy.
        myNewContact.CustomerID = mycontact.UserProperties.Item("ContactID").Value
        myNewContact.Save()
        ' Move returns the item as it now exists in the destination folder, so every later write
        ' goes through newitem.
        newitem = myNewContact.Move(objDestFolder)
        ' Both folder checks run one after the other. A folder named "Account Contacts" whose
        ' default class is "IPM.Contact" therefore leaves the item as plain "IPM.Contact", because
        ' the second write wins.
        If objDestFolder.Name = "Account Contacts" Then
            newitem.messageclass = "IPM.Contact.Account Contact"
            newitem.Save()
        End If
        If objDestFolder.DefaultMessageClass = "IPM.Contact" Then
            newitem.messageclass = "IPM.Contact"
            newitem.Save()
        End If

        ' Closing with olDiscard drops any unsaved state held through the pre-move reference.
        ' Everything that must persist was already saved, either before the move or through
        ' newitem.
        myNewContact.Close(Outlook.OlInspectorClose.olDiscard)
        myNewContact = Nothing
        ' If an earlier step failed and newitem was never set, reading entryid fails too, the
        ' error is passed over, and the function returns Nothing.
        CopyItem = newitem.entryid
        Err.Clear()
    End Function
    ''' <summary>
    ''' Each If below is tested on its own, so one phrase that contains several command words
    ''' triggers every matching branch. InStr matches the command anywhere in the text, while the
    ''' slicing offsets assume the command opens the phrase.
    ''' </summary>
    Private Sub recEngine_SpeechRecognized(ByVal sender As Object, ByVal e As System.Speech.Recognition.SpeechRecognizedEventArgs) Handles recEngine.SpeechRecognized
        On Error Resume Next
        ' A new wait form is created for every recognition and is hidden and closed at the end of
        ' the handler.
        Dim MyWaitForm As frmWait = New frmWait
        MyWaitForm.Label1.Text = "Procressing"
        MyWaitForm.Show()
        MyWaitForm.Refresh()

        ' This command only echoes the recognized text on the wait form and runs no search.
        If InStr(e.Result.Text, "Open test") > 0 Then
            MyWaitForm.Label1.Text = e.Result.Text

            MyWaitForm.Refresh()
        End If
        If InStr(e.Result.Text, "Open Account") > 0 Then

            Dim mystring1 As String
            Dim sqlstring As String
            ' "Open Account " is 13 characters long, so the name starts at character 14. For
            ' example, "Open Account Acme" (17 characters) gives Mid(text, 14, 4) = "Acme".
            mystring1 = Mid(e.Result.Text, 14, Len(e.Result.Text) - 13)
            ' This is a DASL filter, so Like with % on both sides matches the name anywhere in the
            ' subject. Doubling single quotes keeps a name such as O'Brien (sent as O''Brien) from
            ' ending the quoted literal early.
            sqlstring = "@SQL=" & Chr(34) & "urn:schemas:httpmail:subject" & Chr(34) & " Like '%" & Replace(mystring1, "'", "''") & "%'"
            MyWaitForm.Label1.Text = "Found " & e.Result.Text
            MyWaitForm.Refresh()
            Dim MyResults As Outlook.Items
            ' Restrict returns every item in the folder whose subject matches, and the loop opens
            ' a window for each one, so a short or common name can open many items at once.
            MyResults = VoiceHostFolder.Items.Restrict(sqlstring)
            For Each SameFORM In MyResults
                SameFORM.display()

            Next

        End If
        If InStr(e.Result.Text, "Open Contact") > 0 Then

            Dim mystring1 As String
            Dim sqlstring As String
            ' "Open Contact " is also 13 characters, so the same offset of 14 applies. For
            ' example, "Open Contact Lee" gives "Lee".
            mystring1 = Mid(e.Result.Text, 14, Len(e.Result.Text) - 13)
            MyWaitForm.Label1.Text = "Found " & e.Result.Text
            MyWaitForm.Refresh()
            sqlstring = "@SQL=" & Chr(34) & "urn:schemas:httpmail:subject" & Chr(34) & " Like '%" & Replace(mystring1, "'", "''") & "%'"
            Dim MyResults As Outlook.Items
            MyResults = VoiceHostFolder.Items.Restrict(sqlstring)
            For Each SameFORM In MyResults
                SameFORM.display()

            Next

        End If
        If InStr(e.Result.Text, "Open Opportunity for") > 0 Then

            Dim mystring1 As String
            Dim sqlstring As String
            ' Starting at character 22 skips the space after "for". For example, "Open Opportunity
            ' for Acme" (25 characters) gives "Acme".
            mystring1 = Mid(e.Result.Text, 22, Len(e.Result.Text) - 21)
            sqlstring = "@SQL=" & Chr(34) & "urn:schemas:httpmail:subject" & Chr(34) & " Like '%" & Replace(mystring1, "'", "''") & "%'"
            Dim MyResults As Outlook.Items
            MyResults = VoiceHostFolder.Items.Restrict(sqlstring)
            For Each SameFORM In MyResults
                SameFORM.display()

            Next
        End If
        If InStr(e.Result.Text, "Create Note for") > 0 Then

            Dim mystring1 As String
            Dim sqlstring As String
            ' "Create Note for " is 16 characters, so the name starts at character 17. For
            ' example, "Create Note for Lee" (19 characters) gives Mid(text, 17, 3) = "Lee".
            mystring1 = Mid(e.Result.Text, 17, Len(e.Result.Text) - 16)
            sqlstring = "@SQL=" & Chr(34) & "urn:schemas:httpmail:subject" & Chr(34) & " Like '%" & Replace(mystring1, "'", "''") & "%'"

            ' Find returns only the first matching item in the "Account Contacts" subfolder, or
            ' Nothing if none matches. It opens no window.
            Dim ContactResults As Outlook.ContactItem
            'We just want the contacts
            ContactResults = VoiceHostFolder.Folders.Item("Account Contacts").Items.Find(sqlstring)

        End If
        ' Because errors inside the branches are passed over, execution always reaches these
        ' lines, so the wait form is closed even when a search fails.
        MyWaitForm.Hide()
        MyWaitForm.Close()


    End Sub
End Class
