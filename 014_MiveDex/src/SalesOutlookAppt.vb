' Adds a Windows Forms region next to the standard page of Outlook appointments and links each
' appointment to an account, contact, opportunity or inquiry item in the sales folders. When the
' region is shown, it gives an unlinked appointment a fixed set of text user properties. The click
' handlers copy fields from a chosen item onto the appointment and onto the region's labels. The
' pickers and lookups all find their folders from two values in a per-user registry key. A contact
' created from the region is filled in later by a timer that polls until the contact is saved, and
' a nested factory class tells Outlook when and how to build the region.
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Tools
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports System.Windows.Forms

Partial Public Class SalesOutlookAppt

    ''' <summary>
    ''' Fills in the manifest that the nested factory's constructor creates, so the region is
    ''' registered under a display name and placed as an adjoining region below the item's standard
    ''' page rather than replacing it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Sub InitializeManifest(ByVal manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest, ByVal factory As Microsoft.Office.Tools.Outlook.Factory)

        manifest.FormRegionName = "SalesOutlook Appointment"
        manifest.FormRegionType = Microsoft.Office.Tools.Outlook.FormRegionType.Adjoining

    End Sub

    ' Occurs before the form region is displayed.
    ' Use Me.OutlookItem to get a reference to the current Outlook item.
    Private Sub SalesOutlookAppt_FormRegionShowing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormRegionShowing
        ' Appointments are the only items this region is bound to (see the factory's message class
        ' attribute), so the cast is expected to succeed.
        Dim appt As Outlook.AppointmentItem = CType(Me.OutlookItem, Outlook.AppointmentItem)
        Dim uprop As Outlook.UserProperties = Nothing, prop As Outlook.UserProperty = Nothing
        Dim objitemcard As Outlook.Inspector
        Dim strX As String = ""

        ' From here on, any statement that raises an error is skipped and the next one runs, so a
        ' missing user property does not stop the handler.
        On Error Resume Next

        ' If either property is missing, the failing statement is skipped and strX stays empty. If
        ' both exist but are blank, the joined text is also empty, so both cases count as an
        ' unlinked appointment.
        strX = CType(appt.UserProperties("AccountID").Value & appt.UserProperties("ContactID").Value, String)
        If strX = "" Then
            ' Creates all sixteen link properties as text fields, also added to the folder's
            ' fields. Each one starts empty except ApptID, so later handlers can write to them by
            ' name without creating them first.
            uprop = appt.UserProperties
            prop = uprop.Add("Account Name", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("AccountID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Contact Name", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("ContactID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("OppID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Alignment", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Account Manager", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("Team", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            ' ApptID gets a new value from Mapping.GenerateID here. The picker handlers below
            ' later overwrite it with the appointment's EntryID.
            prop = uprop.Add("ApptID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = Mapping.GenerateID()
            prop = uprop.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("NSContactID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("NSOppID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            prop = uprop.Add("NSApptID", Outlook.OlUserPropertyType.olText, True, 1) : prop.Value = ""
            ' The create-contact button appears only for appointments that had no account or
            ' contact link when shown.
            ContactCreate.Visible = True
        End If

        ' Fills the labels from the stored properties. For a new appointment these are the empty
        ' values set just above.
        AccountName.Text = appt.UserProperties("Account Name").Value
        ContactName.Text = appt.UserProperties("Contact Name").Value
        OppName.Text = appt.UserProperties("Opportunity Name").Value
        InquiryName.Text = appt.UserProperties("Inquiry Name").Value
        appt = Nothing
        If Not TypeName(appt) = "Nothing" Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(appt)
        End If

    End Sub

    ' Occurs when the form region is closed.
    ' Use Me.OutlookItem to get a reference to the current Outlook item.
    Private Sub SalesOutlookAppt_FormRegionClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormRegionClosed

    End Sub

    ''' <summary>
    ''' Lets the user pick a contact from the Account Contacts subfolder and copies that contact's
    ''' company, name, IDs and ownership fields onto the appointment. It also adds contact details
    ''' to the subject, location and, for some users, the body.
    ''' </summary>
    Private Sub ContactButton_Click(sender As Object, e As EventArgs) Handles ContactButton.Click
        Dim contactlist As Object
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim adrFolder As Outlook.MAPIFolder
        Dim objFolder As Outlook.Folder
        Dim storeID, foldEntryID As String
        ' CreateSubKey opens the key if it exists and creates it otherwise. If a value is absent,
        ' GetValue returns Nothing and Convert.ToString turns that into an empty string.
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim objRecipients As Outlook.Recipients
        Dim myrecipient As Outlook.ContactItem
        Dim entryID As Object

        ' AccountProfileFolderID and SalesOutlookStoreID together locate the root sales folder.
        ' Every lookup in this class starts from these two registry values.
        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        ' This call runs before On Error Resume Next, so if the folder cannot be resolved the
        ' exception leaves the handler.
        objFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)

        On Error Resume Next
        Dim uprop As Outlook.UserProperties = Nothing
        Dim prop As Outlook.UserProperty = Nothing
        Dim appt As Outlook.AppointmentItem = CType(Me.OutlookItem, Outlook.AppointmentItem)
        Dim constring As String = ""
        ' Narrows the search to the Account Contacts child of the account profile folder. The
        ' picker is given this subfolder's EntryID.
        objFolder = objFolder.Folders("Account Contacts")
        ' The picker is late-bound, so storeid, folderid, searchany, DialogCancel and slist are
        ' resolved at run time and are not type-checked.
        contactlist = CreateObject("ContactList.List", "")
        contactlist.storeid = storeID
        contactlist.folderid = objFolder.EntryID
        ' Opens the picker dialog on the configured folder. Its first argument differs for each
        ' handler (Contacts, Opportunities, Customer Service, Accounts).
        contactlist.searchany("Contacts", "Contact List")
        Dim slist(1, 1) As Object
        ' Nothing changes if the user cancels the dialog.
        If Not contactlist.DialogCancel Then
            slist = contactlist.slist
            ' slist is a two-dimensional result. Row 0 is the chosen entry, column 0 holds its
            ' name and column 7 its entry ID. A blank name stops the handler after a warning.
            If slist(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                Exit Sub
            End If
            entryID = slist(0, 7)
            ' Loads the picked contact from the same store as the folder it was listed from. If
            ' this fails, myrecipient stays Nothing and every later assignment is skipped as an
            ' error.
            myrecipient = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(entryID, objFolder.StoreID)
            ' Overwrites the appointment's account, contact, ownership and external ID fields with
            ' the contact's values. Opportunity and inquiry fields are left as they were.
            appt.UserProperties("Account Name").Value = myrecipient.CompanyName
            appt.UserProperties("AccountID").Value = myrecipient.UserProperties("AccountID").Value
            appt.UserProperties("Contact Name").Value = myrecipient.FullName
            appt.UserProperties("ContactID").Value = myrecipient.UserProperties("ContactID").Value
            appt.UserProperties("Account Manager").Value = myrecipient.UserProperties("Account Manager").Value
            appt.UserProperties("Team").Value = myrecipient.UserProperties("Team").Value
            appt.UserProperties("Alignment").Value = myrecipient.UserProperties("Alignment").Value
            appt.UserProperties("NSAccountID").Value = myrecipient.UserProperties("NSAccountID").Value
            appt.UserProperties("NSContactID").Value = myrecipient.UserProperties("NSContactID").Value
            appt.UserProperties("NSOppID").Value = myrecipient.UserProperties("NSOppID").Value
            ' Points ApptID at the appointment's own store EntryID, replacing the generated value
            ' set when the region was first shown.
            appt.UserProperties("ApptID").Value = appt.EntryID
            AccountName.Text = myrecipient.CompanyName
            ' The label is built from first and last name with one space between them, while the
            ' Contact Name property stores FullName.
            ContactName.Text = myrecipient.FirstName & " " & myrecipient.LastName
            ' The subject and body format depends on whether the current user's address contains a
            ' particular domain fragment.
            If InStr(Globals.SalesOutlook_AddIn.Application.Session.CurrentUser.Address(), "branchoffice.example") > 0 Then
                Me.OutlookItem.subject = CType(Me.OutlookItem.subject & " " & myrecipient.BusinessAddressPostalCode & " " & myrecipient.FullName & " " & myrecipient.BusinessTelephoneNumber & " " & myrecipient.MobileTelephoneNumber & " " & myrecipient.HomeTelephoneNumber, String)
                ' For matching users, the contact's email and notes go above the existing body,
                ' separated by line breaks. Example: email a@b, notes "call Tue", body "agenda"
                ' gives "a@b", "call Tue", "agenda" on three lines.
                Me.OutlookItem.body = CType(myrecipient.Email1Address & vbCrLf & myrecipient.Body & vbCrLf & Me.OutlookItem.body, String)
            Else
                ' For other users, the subject gets full name, company and the three phone numbers
                ' appended after a space each. Empty fields still add their separating spaces.
                Me.OutlookItem.subject = CType(Me.OutlookItem.subject & " " & myrecipient.FullName & " " & myrecipient.CompanyName & " " & myrecipient.BusinessTelephoneNumber & " " & myrecipient.MobileTelephoneNumber & " " & myrecipient.HomeTelephoneNumber, String)
            End If
            ' The location is replaced, not appended: business address, a space, then home
            ' address.
            Me.OutlookItem.location = myrecipient.BusinessAddress & " " & myrecipient.HomeAddress
        End If
    End Sub

    ''' <summary>
    ''' Same picker flow as the contact button, but it searches the Opportunities subfolder and
    ''' copies fields from an opportunity post, including opportunity name and OppID.
    ''' </summary>
    Private Sub OppButton_Click(sender As Object, e As EventArgs) Handles OppButton.Click
        Dim contactlist As Object
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim adrFolder As Outlook.MAPIFolder
        Dim objFolder As Outlook.Folder
        Dim storeID, foldEntryID As String
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim objRecipients As Outlook.Recipients
        Dim myrecipient As Outlook.PostItem
        Dim entryID As Object

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        objFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)

        On Error Resume Next
        Dim uprop As Outlook.UserProperties = Nothing
        Dim prop As Outlook.UserProperty = Nothing
        Dim appt As Outlook.AppointmentItem = CType(Me.OutlookItem, Outlook.AppointmentItem)
        Dim constring As String = ""
        ' The subfolder name picks which kind of item the picker lists. The root folder and store
        ' come from the registry values above.
        objFolder = objFolder.Folders("Opportunities")
        contactlist = CreateObject("ContactList.List", "")
        contactlist.storeid = storeID
        contactlist.folderid = objFolder.EntryID
        contactlist.searchany("Opportunities", "Opportunity List")
        Dim slist(1, 1) As Object
        If Not contactlist.DialogCancel Then
            slist = contactlist.slist
            If slist(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                Exit Sub
            End If
            entryID = slist(0, 7)
            ' Declared as a post item: if the entry ID resolves to some other item type, the
            ' assignment fails and the copy steps below are all skipped.
            myrecipient = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(entryID, objFolder.StoreID)
            ' UserProperties.Find returns Nothing for a property the appointment lacks, so that
            ' line's assignment fails and is skipped. This only works on appointments that were
            ' given the properties when shown.
            appt.UserProperties.Find("Account Name").Value = myrecipient.UserProperties("Account Name").Value
            appt.UserProperties.Find("AccountID").Value = myrecipient.UserProperties("AccountID").Value
            appt.UserProperties.Find("Contact Name").Value = myrecipient.UserProperties("Contact Name").Value
            appt.UserProperties.Find("ContactID").Value = myrecipient.UserProperties("ContactID").Value
            appt.UserProperties.Find("Opportunity Name").Value = myrecipient.UserProperties("Opportunity Name").Value
            appt.UserProperties.Find("OppID").Value = myrecipient.UserProperties("OppID").Value
            appt.UserProperties.Find("Account Manager").Value = myrecipient.UserProperties("Account Manager").Value
            appt.UserProperties.Find("Team").Value = myrecipient.UserProperties("Team").Value
            appt.UserProperties.Find("Alignment").Value = myrecipient.UserProperties("Alignment").Value
            ' The external ID fields are read by indexer, not by Find. Both forms reach the same
            ' named properties.
            appt.UserProperties("NSAccountID").Value = myrecipient.UserProperties("NSAccountID").Value
            appt.UserProperties("NSContactID").Value = myrecipient.UserProperties("NSContactID").Value
            appt.UserProperties("NSOppID").Value = myrecipient.UserProperties("NSOppID").Value
            appt.UserProperties("ApptID").Value = appt.EntryID
            AccountName.Text = myrecipient.UserProperties.Find("Account Name").Value
            ContactName.Text = myrecipient.UserProperties.Find("Contact Name").Value
            OppName.Text = myrecipient.UserProperties.Find("Opportunity Name").Value
        End If

    End Sub

    ''' <summary>
    ''' Picker flow for the Customer Service subfolder. The inquiry's subject becomes the
    ''' appointment's Inquiry Name, and its Inquiry ID is copied alongside the account and contact
    ''' fields.
    ''' </summary>
    Private Sub InquiryButton_Click(sender As Object, e As EventArgs) Handles InquiryButton.Click
        Dim contactlist As Object
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim adrFolder As Outlook.MAPIFolder
        Dim objFolder As Outlook.Folder
        Dim storeID, foldEntryID As String
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim objRecipients As Outlook.Recipients
        Dim myrecipient As Outlook.PostItem
        Dim entryID As Object

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        objFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)

        On Error Resume Next
        Dim uprop As Outlook.UserProperties = Nothing
        Dim prop As Outlook.UserProperty = Nothing
        Dim appt As Outlook.AppointmentItem = CType(Me.OutlookItem, Outlook.AppointmentItem)
        Dim constring As String = ""
        ' Inquiries are read from the Customer Service child of the account profile folder.
        objFolder = objFolder.Folders("Customer Service")
        contactlist = CreateObject("ContactList.List", "")
        contactlist.storeid = storeID
        contactlist.folderid = objFolder.EntryID
        contactlist.searchany("Customer Service", "Inquiry List")
        Dim slist(1, 1) As Object
        If Not contactlist.DialogCancel Then
            slist = contactlist.slist
            If slist(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                Exit Sub
            End If
            entryID = slist(0, 7)
            myrecipient = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(entryID, objFolder.StoreID)
            appt.UserProperties.Find("Account Name").Value = myrecipient.UserProperties("Account Name").Value
            appt.UserProperties.Find("AccountID").Value = myrecipient.UserProperties("AccountID").Value
            appt.UserProperties.Find("Contact Name").Value = myrecipient.UserProperties("Contact Name").Value
            appt.UserProperties.Find("ContactID").Value = myrecipient.UserProperties("ContactID").Value
            ' Inquiry Name comes from the post's Subject, not from a user property on the post.
            appt.UserProperties.Find("Inquiry Name").Value = myrecipient.Subject
            appt.UserProperties.Find("Inquiry ID").Value = myrecipient.UserProperties("Inquiry ID").Value
            appt.UserProperties.Find("Account Manager").Value = myrecipient.UserProperties("Account Manager").Value
            appt.UserProperties.Find("Team").Value = myrecipient.UserProperties("Team").Value
            appt.UserProperties.Find("Alignment").Value = myrecipient.UserProperties("Alignment").Value
            appt.UserProperties("NSAccountID").Value = myrecipient.UserProperties("NSAccountID").Value
            appt.UserProperties("NSContactID").Value = myrecipient.UserProperties("NSContactID").Value
            appt.UserProperties("NSOppID").Value = myrecipient.UserProperties("NSOppID").Value
            appt.UserProperties("ApptID").Value = appt.EntryID
            AccountName.Text = myrecipient.UserProperties.Find("Account Name").Value
            ContactName.Text = myrecipient.UserProperties.Find("Contact Name").Value
            InquiryName.Text = myrecipient.Subject
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick an account item from the root account profile folder, copies
    ''' account-level fields and prefixes the subject with account details.
    ''' </summary>
    Private Sub Account_Click(sender As Object, e As EventArgs) Handles Account.Click
        Dim contactlist As Object
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim adrFolder As Outlook.MAPIFolder
        Dim objFolder As Outlook.Folder
        Dim storeID, foldEntryID As String
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim objRecipients As Outlook.Recipients
        Dim myrecipient As Outlook.PostItem
        Dim entryID As Object

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        ' Reaches the session through GetNamespace("MAPI") instead of Session, which gives the
        ' same namespace object.
        objFolder = objApp.GetNamespace("MAPI").GetFolderFromID(foldEntryID, storeID)

        On Error Resume Next
        Dim uprop As Outlook.UserProperties = Nothing
        Dim prop As Outlook.UserProperty = Nothing
        Dim appt As Outlook.AppointmentItem = CType(Me.OutlookItem, Outlook.AppointmentItem)
        Dim constring As String = ""
        contactlist = CreateObject("ContactList.List", "")
        contactlist.storeid = storeID
        ' Unlike the other pickers, this one is pointed at the root folder itself, taken straight
        ' from the registry, since accounts are not in a subfolder.
        contactlist.folderid = foldEntryID
        contactlist.searchany("Accounts", "Account List")
        Dim slist(1, 1) As Object
        If Not contactlist.DialogCancel Then
            slist = contactlist.slist
            If slist(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                Exit Sub
            End If
            entryID = slist(0, 7)
            ' Contact, opportunity and inquiry fields are not touched here, so a link set earlier
            ' to another account can remain.
            myrecipient = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(entryID, objFolder.StoreID)
            appt.UserProperties.Find("Account Name").Value = myrecipient.UserProperties("Account Name").Value
            appt.UserProperties.Find("AccountID").Value = myrecipient.UserProperties("AccountID").Value
            AccountName.Text = myrecipient.UserProperties.Find("Account Name").Value
            appt.UserProperties.Find("Account Manager").Value = myrecipient.UserProperties("Account Manager").Value
            appt.UserProperties.Find("Team").Value = myrecipient.UserProperties("Team").Value
            appt.UserProperties.Find("Alignment").Value = myrecipient.UserProperties("Alignment").Value
            appt.UserProperties("NSAccountID").Value = myrecipient.UserProperties("NSAccountID").Value
            appt.UserProperties("NSContactID").Value = myrecipient.UserProperties("NSContactID").Value
            appt.UserProperties("NSOppID").Value = myrecipient.UserProperties("NSOppID").Value
            appt.UserProperties("ApptID").Value = appt.EntryID
            ' Puts the account details in front of the existing subject. Example: account
            ' "AcctName", phone "555-0100", city "CityName" and subject "Review" give "AcctName
            ' 555-0100 CityName - Review".
            appt.Subject = myrecipient.UserProperties.Find("Account Name").Value & " " & myrecipient.UserProperties.Find("AccountPhone").Value & " " & myrecipient.UserProperties.Find("AccountCity").Value & " - " & appt.Subject
        End If

    End Sub

    ''' <summary>
    ''' Opens a copy of the current appointment with the same user properties, and gives the copy
    ''' its own ApptID.
    ''' </summary>
    Private Sub FollowUpAppt_Click(sender As Object, e As EventArgs) Handles FollowUpAppt.Click
        Dim apptmeeting As Outlook.AppointmentItem
        Dim copyappt As Outlook.AppointmentItem

        On Error Resume Next
        ' Copy makes a new item from the current one. With error skipping on, a failure leaves
        ' apptmeeting as Nothing and the remaining lines do nothing useful.
        apptmeeting = Me.OutlookItem.Copy
        ' Reloads the copy by its EntryID from the default store (no store ID is passed), so the
        ' changes below go to the stored item.
        copyappt = Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(apptmeeting.EntryID)
        ' ApptID is tied to each item's own EntryID, so the copy must not keep the original's
        ' value.
        copyappt.UserProperties("ApptID").Value = copyappt.EntryID
        copyappt.Display()
        copyappt = Nothing
        apptmeeting = Nothing
    End Sub

    ''' <summary>
    ''' Opens the account item whose AccountID matches the appointment's, searching the root account
    ''' profile folder.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim myrecipient As Outlook.PostItem
        Dim acctProfileFolder As Outlook.Folder
        Dim myFolder As Outlook.MAPIFolder

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        acctProfileFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)
        ' Builds a Restrict-style filter on the custom property. Example: AccountID "A17" gives
        ' [AccountID] = 'A17'. Find returns the first match, or Nothing if there is none.
        myrecipient = acctProfileFolder.Items.Find("[AccountID] = '" & OutlookItem.userproperties("AccountID").value & "'")
        ' There is no On Error here, so the Nothing check is the only guard before Display.
        If myrecipient Is Nothing Then Exit Sub
        myrecipient.Display()
        System.Runtime.InteropServices.Marshal.ReleaseComObject(myrecipient)
        myrecipient = Nothing
    End Sub

    ''' <summary>
    ''' Opens the linked contact if there is one, otherwise starts creating a new contact for this
    ''' appointment.
    ''' </summary>
    Private Sub Contact_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Contact.LinkClicked
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim myrecipient As Outlook.ContactItem
        Dim acctProfileFolder As Outlook.Folder
        Dim myFolder As Outlook.MAPIFolder

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        acctProfileFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)

        ' An empty ContactID means nothing is linked yet, and the else branch creates one.
        If OutlookItem.userproperties("ContactID").Value <> "" Then
            ' Searches Account Contacts first. A contact that is still a lead is found in the
            ' Leads folder beside the root folder.
            myrecipient = acctProfileFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & OutlookItem.userproperties("ContactID").value & "'")

            ' The Leads folder is a sibling of the account profile folder, reached through its
            ' Parent.
            If TypeName(myrecipient) = "Nothing" Then
                myrecipient = acctProfileFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & OutlookItem.userproperties("ContactID").value & "'")
            End If

            ' If neither folder holds the ID, nothing is shown.
            If myrecipient IsNot Nothing Then myrecipient.Display()
            myrecipient = Nothing
        Else
            ' Shares the creation path with the create-contact button, so both start the same
            ' polling timer.
            createContact()
        End If

    End Sub

    ''' <summary>
    ''' Holds the ContactID of a contact created from this region while Timer1 waits for it to be
    ''' saved. It is cleared when the tick finds the contact.
    ''' </summary>
    Dim CheckContactID As String = ""

    ''' <summary>
    ''' Opens the opportunity in the Opportunities subfolder whose OppID matches the appointment's
    ''' OppID property.
    ''' </summary>
    Private Sub Opportunity_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Opportunity.LinkClicked
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim myrecipient As Outlook.PostItem
        Dim acctProfileFolder As Outlook.Folder
        Dim myFolder As Outlook.MAPIFolder

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        acctProfileFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)
        ' If the appointment's OppID is empty, the filter looks for posts with an empty OppID.
        myrecipient = acctProfileFolder.Folders("Opportunities").Items.Find("[OppID] = '" & OutlookItem.userproperties("OppID").value & "'")
        If myrecipient Is Nothing Then Exit Sub
        myrecipient.Display()
        System.Runtime.InteropServices.Marshal.ReleaseComObject(myrecipient)
        myrecipient = Nothing
    End Sub

    ''' <summary>
    ''' Opens the inquiry in the Customer Service subfolder whose Inquiry ID matches the
    ''' appointment's.
    ''' </summary>
    Private Sub Inquiry_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles Inquiry.LinkClicked
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim myrecipient As Outlook.PostItem
        Dim acctProfileFolder As Outlook.Folder
        Dim myFolder As Outlook.MAPIFolder

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        acctProfileFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)
        ' The property name has a space, and the square brackets in the filter keep it as one
        ' field name.
        myrecipient = acctProfileFolder.Folders("Customer Service").Items.Find("[Inquiry ID] = '" & OutlookItem.userproperties("Inquiry ID").value & "'")
        If myrecipient Is Nothing Then Exit Sub
        myrecipient.Display()
        System.Runtime.InteropServices.Marshal.ReleaseComObject(myrecipient)
        myrecipient = Nothing
    End Sub


    ''' <summary>
    ''' Turns the appointment into a meeting and invites the linked contact by their first email
    ''' address, looking the contact up the same way as the contact link.
    ''' </summary>
    Private Sub InviteContact_Click(sender As Object, e As EventArgs) Handles InviteContact.Click
        On Error Resume Next
        Dim objApp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim objFolder As Outlook.Folder
        Dim mycontact As Outlook.ContactItem

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        objFolder = objApp.Session.GetFolderFromID(foldEntryID, storeID)

        ' With error skipping on, a missing ContactID or folder leaves mycontact as Nothing and
        ' the handler ends without changing the appointment.
        mycontact = objFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & OutlookItem.userproperties("ContactID").value & "'")

        ' A contact not found in Account Contacts is looked up in the sibling Leads folder.
        If TypeName(mycontact) = "Nothing" Then
            mycontact = objFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & OutlookItem.userproperties("ContactID").value & "'")
        End If

        If TypeName(mycontact) <> "Nothing" Then
            ' The status must be a meeting before recipients are added, so the appointment can be
            ' sent as an invitation.
            Me.OutlookItem.MeetingStatus = Outlook.OlMeetingStatus.olMeeting
            'Use Add method to add recipients.
            Me.OutlookItem.Recipients.Add(mycontact.Email1Address)
            ' Resolves the added address against the address books so it becomes a proper
            ' recipient.
            Me.OutlookItem.Recipients.ResolveAll()
        End If

        mycontact = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(mycontact)
    End Sub

    ''' <summary>
    ''' Handles the ContactCreate button, which the showing handler makes visible only for
    ''' appointments with no link yet.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ContactCreate.Click
        createContact()
    End Sub

    ''' <summary>
    ''' Makes a new contact with a generated ContactID, links the appointment to that ID at once,
    ''' shows the contact for editing and starts polling for its save.
    ''' </summary>
    Private Sub createContact()
        On Error Resume Next
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim acctProfileFolder As Outlook.Folder
        Dim myrecipient As Outlook.ContactItem
        Dim myFolder As Outlook.MAPIFolder

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        acctProfileFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(foldEntryID, storeID)
        ' The message class string makes the new item use the custom account-contact form in
        ' Account Contacts.
        myrecipient = acctProfileFolder.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact")
        ' The ContactID is created here, before the contact is saved, so the appointment and the
        ' contact share it from the start.
        myrecipient.UserProperties("ContactID").Value = Mapping.GenerateID()
        ' Writing the ID to the appointment now is what lets Timer1_Tick find the contact later by
        ' that ID.
        OutlookItem.userproperties("ContactID").value = myrecipient.UserProperties("ContactID").Value
        myrecipient.Display()
        ' Records the pending ID and then starts the timer. The contact's details are copied only
        ' after it has been saved.
        CheckContactID = OutlookItem.userproperties("ContactID").value
        ' From here on, polling continues until a tick finds the contact in the folder.
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Polls for the contact created by createContact. Once that contact is in Account Contacts,
    ''' copies its details into the appointment and labels and stops itself.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        On Error Resume Next
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim foldEntryID As String, storeID As String
        Dim acctProfileFolder As Outlook.Folder
        Dim mycontact As Outlook.ContactItem
        Dim myFolder As Outlook.MAPIFolder

        foldEntryID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        storeID = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        acctProfileFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(foldEntryID, storeID)
        ' Until the user saves the new contact it is not in the folder's items, so Find returns
        ' Nothing and the tick ends with the timer still running.
        mycontact = acctProfileFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & OutlookItem.userproperties("ContactID").value & "'")

        ' Leaving early keeps Timer1 enabled, so the search repeats on the next tick.
        If TypeName(mycontact) = "Nothing" Then
            Exit Sub
        End If

        ' Same domain check as the contact picker, but here the subject is replaced, not appended
        ' to.
        If InStr(Globals.SalesOutlook_AddIn.Application.Session.CurrentUser.Address(), "branchoffice.example") > 0 Then
            OutlookItem.subject = mycontact.BusinessAddressPostalCode & " " & mycontact.FullName & " " & mycontact.BusinessTelephoneNumber & " " & mycontact.MobileTelephoneNumber & " " & mycontact.HomeTelephoneNumber
            OutlookItem.body = mycontact.Email1Address & vbCrLf & mycontact.Body & vbCrLf & OutlookItem.body
        Else
            ' For other users the body also gets the email and notes added at the top. The contact
            ' picker leaves the body alone in this case.
            OutlookItem.subject = mycontact.FullName & " " & mycontact.CompanyName & " " & mycontact.BusinessTelephoneNumber & " " & mycontact.MobileTelephoneNumber & " " & mycontact.HomeTelephoneNumber
            OutlookItem.body = mycontact.Email1Address & vbCrLf & mycontact.Body & vbCrLf & OutlookItem.body
        End If

        ' Only account-level fields are copied here. The external ID fields are not set by this
        ' path.
        OutlookItem.userproperties("Contact Name").value = mycontact.FirstName & " " & mycontact.LastName
        OutlookItem.userproperties("Account Name").value = mycontact.CompanyName
        OutlookItem.userproperties("AccountID").value = mycontact.UserProperties("AccountID").Value
        OutlookItem.userproperties("Alignment").value = mycontact.UserProperties("Alignment").Value
        OutlookItem.userproperties("Account Manager").value = mycontact.UserProperties("Account Manager").Value
        OutlookItem.userproperties("Team").value = mycontact.UserProperties("Team").Value
        OutlookItem.location = mycontact.BusinessAddress & " " & mycontact.HomeAddress

        ContactName.Text = mycontact.FirstName & " " & mycontact.LastName
        AccountName.Text = mycontact.CompanyName

        ' Stops polling and clears the pending ID, so the copy runs only once for each created
        ' contact.
        Timer1.Enabled = False
        CheckContactID = ""
    End Sub

    ''' <summary>
    ''' The attributes bind this factory to items of the appointment message class and give the name
    ''' under which the region is registered.
    ''' </summary>
    <Microsoft.Office.Tools.Outlook.FormRegionMessageClassAttribute("IPM.Appointment")> _
    <Microsoft.Office.Tools.Outlook.FormRegionNameAttribute("SalesOutlook Ribbon.SalesOutlookAppt")> _
    Public Class SalesOutlookApptFactory
        Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory

        ''' <summary>
        ''' Raised from IsDisplayedForItem so a handler can veto showing the region for a given
        ''' item.
        ''' </summary>
        Public Event FormRegionInitializing As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventHandler Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.FormRegionInitializing

        Private _Manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest

        ''' <summary>
        ''' Builds the manifest once for each factory and lets the outer class's shared
        ''' InitializeManifest fill in its name and type.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            Me._Manifest = Globals.Factory.CreateFormRegionManifest()
            SalesOutlookAppt.InitializeManifest(Me._Manifest, Globals.Factory)
        End Sub

        ''' <summary>
        ''' Outlook reads the region's name and adjoining placement from this manifest.
        ''' </summary>
        Public ReadOnly Property Manifest() As Microsoft.Office.Tools.Outlook.FormRegionManifest Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Manifest
            Get
                Return Me._Manifest
            End Get
        End Property

        ''' <summary>
        ''' Makes a new region for each Outlook form region and sets its Factory back to this
        ''' instance.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function CreateFormRegion(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion) As Microsoft.Office.Tools.Outlook.IFormRegion Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.CreateFormRegion
            Dim form As SalesOutlookAppt = New SalesOutlookAppt(formRegion)
            form.Factory = Me
            Return form
        End Function

        ''' <summary>
        ''' Kind is WindowsForms, so no form storage bytes are provided, and this call throws
        ''' NotSupportedException.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function GetFormRegionStorage(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Byte() Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.GetFormRegionStorage
            Throw New System.NotSupportedException()
        End Function

        ''' <summary>
        ''' Raises FormRegionInitializing with Cancel false. The region is shown unless a handler
        ''' sets Cancel to true.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function IsDisplayedForItem(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Boolean Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.IsDisplayedForItem
            ' The final False fills the event arguments' cancel flag. The next line sets Cancel
            ' explicitly, so the region is shown by default.
            Dim cancelArgs As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs = Globals.Factory.CreateFormRegionInitializingEventArgs(outlookItem, formRegionMode, formRegionSize, False)
            cancelArgs.Cancel = False
            ' The handler below is empty, so as written the region is shown for every appointment.
            RaiseEvent FormRegionInitializing(Me, cancelArgs)
            Return Not cancelArgs.Cancel
        End Function

        ''' <summary>
        ''' Tells the runtime the region is built from Windows Forms controls, which is why
        ''' GetFormRegionStorage is never needed.
        ''' </summary>
        Public ReadOnly Property Kind() As Microsoft.Office.Tools.Outlook.FormRegionKindConstants Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Kind
            Get
                Return Microsoft.Office.Tools.Outlook.FormRegionKindConstants.WindowsForms
            End Get
        End Property

        ' Occurs before the form region is initialized.
        ' To prevent the form region from appearing, set e.Cancel to true.
        ' Use e.OutlookItem to get a reference to the current Outlook item.
        Private Sub SalesOutlookApptFactory_FormRegionInitializing(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs) Handles Me.FormRegionInitializing

        End Sub
    End Class

End Class
