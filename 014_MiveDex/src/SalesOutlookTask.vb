' Adds a form region to Outlook task items that ties each task to an account, contact, opportunity
' or customer-service inquiry, kept as user properties on the task. When the region shows, a task
' without linking IDs gets its full set of text properties, and the stored names are copied into
' the labels. Each pick button reads the folder and store IDs saved under the current user's
' registry key and opens a late-bound list dialog over the matching folder. It then copies the
' chosen item's properties into the task. Each link label finds the linked item by its stored ID
' in the same folders and opens it, and the follow-up button opens a copy of the task with a
' TaskID of its own.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Outlook
Imports System.Security.Cryptography
Imports Microsoft.Win32

Partial Public Class SalesOutlookTask

    <FormRegionMessageClass(FormRegionMessageClassAttribute.Task)> _
    <FormRegionName("SalesOutlook Ribbon.SalesOutlookTask")> _
    Partial Public Class SalesOutlookTaskFactory

        ' Occurs before the form region is initialized.

        ' To prevent the form region from appearing, set e.Cancel to true.

        ' Use e.OutlookItem to get a reference to the current Outlook item.

        Private Sub SalesOutlookTaskFactory_FormRegionInitializing(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs) Handles Me.FormRegionInitializing


        End Sub
    End Class

    ' Occurs before the form region is displayed.
    ' Use this.OutlookItem to get a reference to the current Outlook item.
    ' Use this.OutlookFormRegion to get a reference to the form region.
    Private Sub SalesOutlookTask_FormRegionShowing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormRegionShowing

        ' The region is registered only for task items, so the form's item is cast straight to a
        ' TaskItem; every pick handler below repeats this cast before it writes properties.
        Dim myItem As TaskItem = DirectCast(OutlookItem, TaskItem)
        Dim myColumns As UserProperties = Nothing
        Dim myColumn As UserProperty = Nothing
        Dim sMapID As String = ""

        ' From here on, an error skips its statement and execution continues. Reading a property
        ' the task does not have therefore leaves sMapID as the empty string rather than failing.
        ' A task whose AccountID and ContactID both hold empty strings also takes the branch
        ' below.
        On Error Resume Next
        'Look for a Mapping ID,
        sMapID = myItem.UserProperties("AccountID").Value & myItem.UserProperties("ContactID").Value

        'If no User Properties then add them.
        If sMapID = "" Then
            'add mapping ids to task.

            myColumns = myItem.UserProperties
            ' Each field is added as a text property, and the True argument also adds it to the
            ' folder's fields. Every field starts as an empty string, so the CStr reads below and
            ' in later handlers find a value. The names here are the exact keys that the pick and
            ' link handlers read and write.
            myColumn = myColumns.Add("Account Name", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("AccountID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Contact Name", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("ContactID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Opportunity Name", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("OppID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Inquiry Name", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Inquiry ID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Alignment", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Account Manager", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("Team", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("TaskID", OlUserPropertyType.olText, True, 1)
            ' Only TaskID starts with a value, and the pick handlers later replace it with the
            ' task's EntryID once the task has been saved.
            myColumn.Value = Mapping.GenerateID
            ' The NS-prefixed IDs are filled only by copying from a picked item; NSTaskID is
            ' created here, but none of this class's handlers write to it.
            myColumn = myColumns.Add("NSAccountID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("NSContactID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("NSOppID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
            myColumn = myColumns.Add("NSTaskID", OlUserPropertyType.olText, True, 1)
            myColumn.Value = ""
        End If


        'Show Our values
        AccountName.Text = CStr(myItem.UserProperties("Account Name").Value)
        ' The labels are refreshed from the task's properties each time the region shows, so a
        ' task that has just received its fields shows four empty names.
        ContactName.Text = CStr(myItem.UserProperties("Contact Name").Value)
        OppName.Text = CStr(myItem.UserProperties("Opportunity Name").Value)
        InquiryName.Text = CStr(myItem.UserProperties("Inquiry Name").Value)
        myItem = Nothing
    End Sub

    ' Occurs when the form region is closed.
    ' Use this.OutlookItem to get a reference to the current Outlook item.
    ' Use this.OutlookFormRegion to get a reference to the form region.
    Private Sub SalesOutlookTask_FormRegionClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormRegionClosed

    End Sub

    ''' <summary>
    ''' Links the task to an account. The chosen profile item supplies the account name and ID, the
    ''' account manager, team and alignment, and three NS IDs. Contact, opportunity and inquiry
    ''' fields already on the task are left as they are.
    ''' </summary>
    Private Sub Account_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Account.Click
        Dim oOutlook = Globals.SalesOutlook_AddIn.Application
        ' CreateSubKey opens the key and creates it if it is absent, so a missing key gives null
        ' values, which Convert.ToString turns into empty strings. AccountProfileFolderID names
        ' the root folder, and the other pick handlers open named subfolders beneath it.
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sContactFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        ' This lookup comes before On Error Resume Next, so a folder that cannot be found raises
        ' an error out of the handler instead of being skipped.
        Dim myFolder As Folder = DirectCast(oOutlook.GetNamespace("MAPI").GetFolderFromID(sContactFolderEntryID, sStoreID), Folder)

        On Error Resume Next
        Dim myColumns As UserProperties = Nothing
        Dim myColumn As UserProperty = Nothing
        Dim myItem As TaskItem = DirectCast(OutlookItem, TaskItem)
        Dim sMapID As String = ""
        Dim oList As Object

        ' The list object is created late-bound from its ProgID, so storeid, folderid, searchany,
        ' DialogCancel and slist are resolved only at run time. It receives the store and folder
        ' IDs, and the two strings passed to searchany.
        oList = CreateObject("ContactList.List")
        oList.storeid = sStoreID
        oList.folderid = sContactFolderEntryID
        oList.searchany("Accounts", "Account List")

        ' This placeholder array is replaced by slist. Only row 0 is read: column 0 holds the name
        ' that is checked for blank, and column 7 holds the entry ID of the chosen item.
        Dim aList(1, 1) As Object 'will hold returned list
        If Not oList.DialogCancel Then 'list of items
            aList = oList.slist
            ' A blank name in row 0 is treated as no selection: the message is shown and the task
            ' is left unchanged.
            If aList(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
            Else

                ' The entry ID from column 7 is paired with the account folder's store ID, so the
                ' chosen item must live in the same store as that folder.
                Dim lEntryID As Object = aList(0, 7)
                ' This local OutlookItem shadows the region's own OutlookItem property inside the
                ' block, which is why the task was captured in myItem beforehand. The picked item
                ' is cast to a PostItem.
                Dim OutlookItem As PostItem = DirectCast(Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(lEntryID, myFolder.StoreID), PostItem)

                ' Find returns Nothing for a property the task lacks. Under On Error Resume Next,
                ' each failing line is skipped on its own, so one missing field does not stop the
                ' rest of the copy.
                myItem.UserProperties.Find("Account Name").Value = OutlookItem.UserProperties("Account Name").Value
                myItem.UserProperties.Find("AccountID").Value = OutlookItem.UserProperties("AccountID").Value
                AccountName.Text = CStr(OutlookItem.UserProperties.Find("Account Name").Value)
                myItem.UserProperties.Find("Account Manager").Value = OutlookItem.UserProperties("Account Manager").Value
                myItem.UserProperties.Find("Team").Value = OutlookItem.UserProperties("Team").Value
                myItem.UserProperties.Find("Alignment").Value = OutlookItem.UserProperties("Alignment").Value

                ' NSTaskID is not among the copied IDs, so the task keeps its own value for it.
                myItem.UserProperties("NSAccountID").Value = OutlookItem.UserProperties("NSAccountID").Value
                myItem.UserProperties("NSContactID").Value = OutlookItem.UserProperties("NSContactID").Value
                myItem.UserProperties("NSOppID").Value = OutlookItem.UserProperties("NSOppID").Value
                ' TaskID follows the task's own EntryID after every pick on a saved task. Outlook assigns EntryID
                ' only when an item is saved, so an unsaved task keeps its generated TaskID.
                If myItem.EntryID <> "" Then myItem.UserProperties("TaskID").Value = myItem.EntryID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Links the task to a contact in the "Account Contacts" subfolder. The account name comes from
    ''' the contact's CompanyName, and the contact name is built from its first and last names.
    ''' Opportunity and inquiry fields on the task stay as they are.
    ''' </summary>
    Private Sub ContactButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContactButton.Click

        Dim oOutlook = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sContactFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myFolder As Folder = DirectCast(oOutlook.Session.GetFolderFromID(sContactFolderEntryID, sStoreID), Folder)

        On Error Resume Next
        Dim myColumns As UserProperties = Nothing
        Dim myColumn As UserProperty = Nothing
        Dim myItem As TaskItem = DirectCast(OutlookItem, TaskItem)
        Dim sMapID As String = ""
        Dim oList As Object

        ' The folder variable is reused for the subfolder, so the store ID and entry ID passed on
        ' below belong to "Account Contacts". If the subfolder is missing, the error is skipped
        ' and myFolder keeps the root folder.
        myFolder = DirectCast(myFolder.Folders.Item("Account Contacts"), Folder)

        oList = CreateObject("ContactList.List")
        oList.storeid = sStoreID
        oList.folderid = myFolder.EntryID
        oList.searchany("Contacts", "Contact List")

        Dim aList(1, 1) As Object 'will hold returned list
        If Not oList.DialogCancel Then 'list of items
            aList = oList.slist
            If aList(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
                Exit Sub
            Else

                Dim lEntryID As Object = aList(0, 7)
                ' The item is cast to ContactItem, so CompanyName, FirstName and LastName come
                ' from the contact's built-in fields, while the IDs and team fields are read from
                ' its user properties.
                Dim OutlookItem As ContactItem = DirectCast(Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(lEntryID, myFolder.StoreID), ContactItem)

                myItem.UserProperties.Find("Account Name").Value = OutlookItem.CompanyName
                myItem.UserProperties.Find("AccountID").Value = OutlookItem.UserProperties("AccountID").Value
                ' The name is joined with one space: first name "A" and last name "B" give "A B".
                ' A contact with neither name gives a single space, and the label below shows the
                ' same text.
                myItem.UserProperties.Find("Contact Name").Value = OutlookItem.FirstName & " " & OutlookItem.LastName
                myItem.UserProperties.Find("ContactID").Value = OutlookItem.UserProperties("ContactID").Value
                myItem.UserProperties.Find("Account Manager").Value = OutlookItem.UserProperties("Account Manager").Value
                myItem.UserProperties.Find("Team").Value = OutlookItem.UserProperties("Team").Value
                myItem.UserProperties.Find("Alignment").Value = OutlookItem.UserProperties("Alignment").Value

                myItem.UserProperties("NSAccountID").Value = OutlookItem.UserProperties("NSAccountID").Value
                myItem.UserProperties("NSContactID").Value = OutlookItem.UserProperties("NSContactID").Value
                myItem.UserProperties("NSOppID").Value = OutlookItem.UserProperties("NSOppID").Value
                If myItem.EntryID <> "" Then myItem.UserProperties("TaskID").Value = myItem.EntryID

                AccountName.Text = OutlookItem.CompanyName
                ContactName.Text = OutlookItem.FirstName & " " & OutlookItem.LastName

            End If
        End If
        myItem = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(myItem)
    End Sub

    ''' <summary>
    ''' Links the task to an opportunity from the "Opportunities" subfolder. Besides the account and
    ''' contact fields, it copies the opportunity name and OppID; the inquiry fields stay as they
    ''' are.
    ''' </summary>
    Private Sub OppButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OppButton.Click
        Dim oOutlook = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sContactFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myFolder As Folder = DirectCast(oOutlook.Session.GetFolderFromID(sContactFolderEntryID, sStoreID), Folder)

        On Error Resume Next
        Dim myColumns As UserProperties = Nothing
        Dim myColumn As UserProperty = Nothing
        Dim myItem As TaskItem = DirectCast(OutlookItem, TaskItem)
        Dim sMapID As String = ""
        Dim oList As Object

        ' As with the contact picker, a missing "Opportunities" subfolder leaves myFolder pointing
        ' at the root folder, because the failed statement is skipped.
        myFolder = DirectCast(myFolder.Folders.Item("Opportunities"), Folder)

        oList = CreateObject("ContactList.List")
        oList.storeid = sStoreID
        oList.folderid = myFolder.EntryID
        oList.searchany("Opportunities", "Opportunity List")

        Dim aList(1, 1) As Object 'will hold returned list
        If Not oList.DialogCancel Then 'list of items
            aList = oList.slist
            If aList(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
                Exit Sub
            Else

                Dim lEntryID As Object = aList(0, 7)
                Dim OutlookItem As PostItem = DirectCast(Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(lEntryID, myFolder.StoreID), PostItem)

                myItem.UserProperties.Find("Account Name").Value = OutlookItem.UserProperties("Account Name").Value
                myItem.UserProperties.Find("AccountID").Value = OutlookItem.UserProperties("AccountID").Value
                myItem.UserProperties.Find("Contact Name").Value = OutlookItem.UserProperties("Contact Name").Value
                myItem.UserProperties.Find("ContactID").Value = OutlookItem.UserProperties("ContactID").Value
                myItem.UserProperties.Find("Account Manager").Value = OutlookItem.UserProperties("Account Manager").Value
                myItem.UserProperties.Find("Team").Value = OutlookItem.UserProperties("Team").Value
                myItem.UserProperties.Find("Alignment").Value = OutlookItem.UserProperties("Alignment").Value
                myItem.UserProperties.Find("Opportunity Name").Value = OutlookItem.UserProperties("Opportunity Name").Value
                myItem.UserProperties.Find("OppID").Value = OutlookItem.UserProperties("OppID").Value

                myItem.UserProperties("NSAccountID").Value = OutlookItem.UserProperties("NSAccountID").Value
                myItem.UserProperties("NSContactID").Value = OutlookItem.UserProperties("NSContactID").Value
                myItem.UserProperties("NSOppID").Value = OutlookItem.UserProperties("NSOppID").Value
                If myItem.EntryID <> "" Then myItem.UserProperties("TaskID").Value = myItem.EntryID

                ' The labels are filled from the picked item rather than from the task, so they
                ' show its values even if a write to the task was skipped.
                AccountName.Text = CStr(OutlookItem.UserProperties.Find("Account Name").Value)
                ContactName.Text = CStr(OutlookItem.UserProperties.Find("Contact Name").Value)
                OppName.Text = CStr(OutlookItem.UserProperties.Find("Opportunity Name").Value)

            End If
        End If
        myItem = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(myItem)
    End Sub

    ''' <summary>
    ''' Links the task to a customer-service inquiry from the "Customer Service" subfolder. The list
    ''' is searched as "Customer Service" with the title "Inquiry List", and opportunity fields on
    ''' the task stay as they are.
    ''' </summary>
    Private Sub InquiryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InquiryButton.Click
        Dim oOutlook = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sContactFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myFolder As Folder = DirectCast(oOutlook.Session.GetFolderFromID(sContactFolderEntryID, sStoreID), Folder)

        On Error Resume Next
        Dim myColumns As UserProperties = Nothing
        Dim myColumn As UserProperty = Nothing
        Dim myItem As TaskItem = DirectCast(OutlookItem, TaskItem)
        Dim sMapID As String = ""
        Dim oList As Object

        myFolder = DirectCast(myFolder.Folders.Item("Customer Service"), Folder)

        oList = CreateObject("ContactList.List")
        oList.storeid = sStoreID
        oList.folderid = myFolder.EntryID
        oList.searchany("Customer Service", "Inquiry List")

        Dim aList(1, 1) As Object 'will hold returned list
        If Not oList.DialogCancel Then 'list of items
            aList = oList.slist
            If aList(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", vbExclamation, "SalesOutlook")
            Else

                Dim lEntryID As Object = aList(0, 7)
                Dim OutlookItem As PostItem = DirectCast(Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(lEntryID, myFolder.StoreID), PostItem)

                myItem.UserProperties.Find("Account Name").Value = OutlookItem.UserProperties("Account Name").Value
                myItem.UserProperties.Find("AccountID").Value = OutlookItem.UserProperties("AccountID").Value
                myItem.UserProperties.Find("Contact Name").Value = OutlookItem.UserProperties("Contact Name").Value
                myItem.UserProperties.Find("ContactID").Value = OutlookItem.UserProperties("ContactID").Value
                ' The inquiry's name is taken from its Subject rather than from a user property,
                ' so both the task field and the label follow the inquiry's subject line.
                myItem.UserProperties.Find("Inquiry Name").Value = OutlookItem.Subject
                myItem.UserProperties.Find("Inquiry ID").Value = OutlookItem.UserProperties("Inquiry ID").Value
                myItem.UserProperties.Find("Account Manager").Value = OutlookItem.UserProperties("Account Manager").Value
                myItem.UserProperties.Find("Team").Value = OutlookItem.UserProperties("Team").Value
                myItem.UserProperties.Find("Alignment").Value = OutlookItem.UserProperties("Alignment").Value
                myItem.UserProperties("NSAccountID").Value = OutlookItem.UserProperties("NSAccountID").Value
                myItem.UserProperties("NSContactID").Value = OutlookItem.UserProperties("NSContactID").Value
                myItem.UserProperties("NSOppID").Value = OutlookItem.UserProperties("NSOppID").Value
                If myItem.EntryID <> "" Then myItem.UserProperties("TaskID").Value = myItem.EntryID

                AccountName.Text = CStr(OutlookItem.UserProperties.Find("Account Name").Value)
                ContactName.Text = CStr(OutlookItem.UserProperties.Find("Contact Name").Value)
                InquiryName.Text = OutlookItem.Subject
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a duplicate of this task as a follow-up. The duplicate carries all of the task's
    ''' linking properties but gets a TaskID of its own.
    ''' </summary>
    Private Sub FollowUpTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FollowUpTask.Click
        On Error Resume Next
        ' Copy returns a new item, and the rest of the method relies on that item having an
        ' EntryID, because it is looked up again by that ID.
        Dim mycurItem As TaskItem = CType(OutlookItem.Copy, TaskItem)

        ' The entry ID is resolved without a store ID, so the session looks for it in its default
        ' store.
        Dim myItem As TaskItem = DirectCast(Globals.SalesOutlook_AddIn.Application.Session.GetItemFromID(mycurItem.EntryID, Type.Missing), TaskItem)

        ' This overwrites the TaskID copied from the source task, so the two tasks no longer share
        ' one. The change is not saved here; it persists only if the opened item is saved.
        myItem.UserProperties("TaskID").Value = myItem.EntryID

        ' If an earlier step failed and myItem is Nothing, this call is skipped under On Error
        ' Resume Next and no window opens.
        myItem.Display(Type.Missing)

        myItem = Nothing
        mycurItem = Nothing

    End Sub

    ''' <summary>
    ''' Opens the account profile whose AccountID matches the task's, searching only the root
    ''' profile folder.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked


        Dim oOutlookApp = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sProfileFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myAccountManagerFolder As Folder = DirectCast(oOutlookApp.Session.GetFolderFromID(sProfileFolderEntryID, sStoreID), Folder)

        ' The filter is built from the stored ID: an AccountID of 42 gives [AccountID] = '42'.
        ' Find returns the first match or Nothing. Me.OutlookItem is used late-bound here, so
        ' userproperties and value are resolved at run time.
        Dim olistitem As PostItem = myAccountManagerFolder.Items.Find("[AccountID] = '" & Me.OutlookItem.userproperties("AccountID").value & "'")

        ' An empty or unmatched ID leaves the link doing nothing, because an item is shown only
        ' when Find returned one.
        If olistitem IsNot Nothing Then olistitem.Display()
        olistitem = Nothing

    End Sub

    ''' <summary>
    ''' Opens the linked contact, searching "Account Contacts" first and then a "Leads" folder.
    ''' </summary>
    Private Sub Contact_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Contact.LinkClicked
        Dim oOutlookApp = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sProfileFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myAccountManagerFolder As Folder = DirectCast(oOutlookApp.Session.GetFolderFromID(sProfileFolderEntryID, sStoreID), Folder)

        ' The local OutlookItem shadows the region's property, so the task's ContactID has to be
        ' read through Me.OutlookItem.
        Dim OutlookItem As ContactItem = myAccountManagerFolder.Folders.Item("Account Contacts").Items.Find("[ContactID] = '" & Me.OutlookItem.userproperties("ContactID").value & "'")
        ' TypeName returns "Nothing" when Find found no contact, and that triggers the second
        ' search.
        If TypeName(OutlookItem) = "Nothing" Then
            ' "Leads" is looked up beside the profile folder, through its Parent, rather than
            ' beneath it. If this search also finds nothing, the variable stays Nothing and
            ' nothing is shown.
            OutlookItem = myAccountManagerFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & Me.OutlookItem.userproperties("ContactID").value & "'")
        End If

        If OutlookItem IsNot Nothing Then OutlookItem.Display()
        OutlookItem = Nothing

    End Sub

    ''' <summary>
    ''' Opens the opportunity whose OppID matches the task's, searching only the "Opportunities"
    ''' subfolder.
    ''' </summary>
    Private Sub Opportunity_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Opportunity.LinkClicked
        Dim oOutlookApp = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sProfileFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myAccountManagerFolder As Folder = DirectCast(oOutlookApp.Session.GetFolderFromID(sProfileFolderEntryID, sStoreID), Folder)

        Dim OutlookItem As PostItem = myAccountManagerFolder.Folders.Item("Opportunities").Items.Find("[OppID] = '" & Me.OutlookItem.userproperties("OppID").value & "'")
        If OutlookItem IsNot Nothing Then OutlookItem.Display()
        OutlookItem = Nothing
    End Sub

    ''' <summary>
    ''' Opens the inquiry in the "Customer Service" subfolder whose Inquiry ID matches the task's.
    ''' </summary>
    Private Sub Inquiry_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Inquiry.LinkClicked
        Dim oOutlookApp = Globals.SalesOutlook_AddIn.Application
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sProfileFolderEntryID As String = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        Dim sStoreID As String = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        regkey.Close()

        Dim myAccountManagerFolder As Folder = DirectCast(oOutlookApp.Session.GetFolderFromID(sProfileFolderEntryID, sStoreID), Folder)

        ' The property name contains a space; the square brackets in the filter let Find treat
        ' "Inquiry ID" as one field name.
        Dim OutlookItem As PostItem = myAccountManagerFolder.Folders.Item("Customer Service").Items.Find("[Inquiry ID] = '" & Me.OutlookItem.userproperties("Inquiry ID").value & "'")
        If OutlookItem IsNot Nothing Then OutlookItem.Display()
        OutlookItem = Nothing

    End Sub

End Class
