' Links an Outlook task to account, contact, opportunity and inquiry records, and opens those
' records again from the task. When the region shows, the task gets a set of custom text user
' properties if it does not have them yet, and the labels are filled from the stored names. Each
' of the four buttons reads a folder ID and a store ID from a current-user registry key and opens
' the "ContactList.List" picker on a folder. It then loads the picked record by its entry ID and
' copies its linking fields onto the task. The link labels work the other way: they search a
' folder for the record whose ID property matches the one stored on the task, and display it. The
' task's user properties are the state these handlers share, so the showing handler has to create
' them before any button writes to them.
Imports Outlook_Factory = Microsoft.Office.Tools.Outlook.Factory
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Outlook
Imports MiveDex.Mapping
Imports Microsoft.Win32
Imports Microsoft.Office.Tools
Imports Outlook_Addin = MiveDex.Globals


Partial Public Class SalesOutlookTask

#Region "Form Region Factory"
    Partial Public Class SalesOutlookTaskFactory

        ''' <summary>
        ''' Handles the factory's initializing event. The body is empty, so no check is made and
        ''' nothing here stops the region from being created.
        ''' </summary>
        Private Sub SalesOutlookTaskFactory_FormRegionInitializing(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs) Handles Me.FormRegionInitializing

        End Sub

    End Class
#End Region

#Region "Events"
    ''' <summary>
    ''' Prepares the task the region is shown on. If the task does not yet hold account or contact
    ''' IDs, it adds the full set of custom properties. It then copies the four stored names into
    ''' the labels.
    ''' </summary>
    Private Sub SalesOutlookTask_FormRegionShowing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormRegionShowing
        Dim Item As Outlook.TaskItem = Me.OutlookItem

        Dim itemUserProperties As Outlook.UserProperties = Nothing
        Dim userProperty As Outlook.UserProperty = Nothing
        Dim UPA As String = ""

        ' Under this handler, a statement that fails is skipped and execution continues with the
        ' next one. A missing property therefore leaves UPA empty, or a label unchanged, instead
        ' of raising an error.
        On Error Resume Next

        ' The two IDs are joined to test whether either one is present. For example, AccountID
        ' "A12" with ContactID "" gives "A12", and the block is skipped. Blank or missing values
        ' on both give "", so the block also runs on a task whose two ID properties exist but are
        ' empty. Any error raised inside the block is skipped.
        UPA = Item.UserProperties("AccountID").Value & Item.UserProperties("ContactID").Value
        ' The properties are added with AddToFolderFields set to True, and all of them are text.
        ' The buttons and link labels look each one up by these exact name strings, so renaming a
        ' property here breaks those lookups.
        If UPA = "" Then '... no user properties add custom user-defined fields.
            itemUserProperties = Item.UserProperties
            userProperty = itemUserProperties.Add("Account Name", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("AccountID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Contact Name", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )

            userProperty.Value = ""

            userProperty = itemUserProperties.Add("ContactID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Opportunity Name", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("OppID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Inquiry Name", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Inquiry ID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Alignment", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Account Manager", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("Team", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            ' Of all these properties, TaskID is the one that gets a non-empty starting value.
            userProperty = itemUserProperties.Add("TaskID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            ' Each selection handler below overwrites TaskID with the task's EntryID once the
            ' task has been saved, so an unsaved task keeps this generated value.
            userProperty.Value = GenerateID()

            userProperty = itemUserProperties.Add("NSAccountID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("NSContactID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("NSOppID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""

            userProperty = itemUserProperties.Add("NSTaskID", Outlook.OlUserPropertyType.olText, True, 1 'Outlook.OlFormatText.olFormatTextText
            )
            userProperty.Value = ""
        End If

        ' These labels show the names saved on the task. For a new task they are the empty values
        ' set above, and after a button has run they are the names it copied in.
        AccountName.Text = Item.UserProperties("Account Name").Value
        ContactName.Text = Item.UserProperties("Contact Name").Value
        OppName.Text = Item.UserProperties("Opportunity Name").Value
        InquiryName.Text = Item.UserProperties("Inquiry Name").Value

        ' Clears only this local reference to the task. The region's own OutlookItem is not
        ' affected.
        Item = Nothing
    End Sub

    ''' <summary>
    ''' The closed event is handled with an empty body, so nothing is saved or released when the
    ''' region closes.
    ''' </summary>
    Private Sub SalesOutlookTask_FormRegionClosed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormRegionClosed

    End Sub
#End Region

#Region "Account Button"
    ''' <summary>
    ''' Lets the user pick an account and copies its fields onto the task. Unlike the other buttons,
    ''' it searches the account profile folder itself rather than a subfolder. The registry read and
    ''' the folder lookup come before On Error Resume Next, so a failure in either of them leaves
    ''' the handler as an exception.
    ''' </summary>
    Private Sub Account_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Account.Click
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        ' CreateSubKey opens the key, creating it if it does not exist. A value that is absent
        ' comes back as Nothing, and Convert.ToString turns that into an empty string.
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctprofilefolder As Outlook.Folder = Application.GetNamespace("MAPI").GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim selector As Object

        On Error Resume Next
        Dim bizcard As Outlook.TaskItem = Me.OutlookItem

        ' The picker is late-bound COM. Its store and folder must be set before searchany opens
        ' the list, and DialogCancel reports whether the user cancelled.
        selector = CreateObject("ContactList.List")
        selector.storeid = sSalesOutlookStoreID
        selector.folderid = sAcctProfileFolderID
        selector.searchany("Accounts", "Account List")
        ' The 2-by-2 array is replaced by the picker's slist. In slist, row 0 is the chosen entry,
        ' column 0 holds its name and column 7 holds its entry ID.
        Dim Temp(1, 1) As Object

        If Not selector.DialogCancel Then
            Temp = selector.slist
            ' An empty name in the first row is treated as no real selection. The task is left
            ' unchanged and a warning is shown.
            If Temp(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
            Else
                Dim AcctEntryID = Temp(0, 7)
                ' The entry ID from column 7 is resolved in the profile folder's store. The result
                ' is typed as a PostItem, so the account record is read through its user
                ' properties.
                Dim SalesOutlookRecipientsEnum As Outlook.PostItem = Outlook_Addin.SalesOutlook_AddIn.Application.Session.GetItemFromID(AcctEntryID, acctprofilefolder.StoreID)

                ' Find returns Nothing for a property the task lacks, and the write to Value then
                ' fails and is skipped. The Item calls further down raise on a missing name, which
                ' is also skipped. In both cases a missing property is left unset without any
                ' message.
                bizcard.UserProperties.Find("Account Name").Value = SalesOutlookRecipientsEnum.UserProperties("Account Name").Value
                bizcard.UserProperties.Find("AccountID").Value = SalesOutlookRecipientsEnum.UserProperties("AccountID").Value
                AccountName.Text = SalesOutlookRecipientsEnum.UserProperties.Find("Account Name").Value
                bizcard.UserProperties.Find("Account Manager").Value = SalesOutlookRecipientsEnum.UserProperties("Account Manager").Value
                bizcard.UserProperties.Find("Team").Value = SalesOutlookRecipientsEnum.UserProperties("Team").Value
                bizcard.UserProperties.Find("Alignment").Value = SalesOutlookRecipientsEnum.UserProperties("Alignment").Value
                ' The account record's NS IDs overwrite all three of the task's NS fields,
                ' including the contact and opportunity ones. Picking an account therefore
                ' replaces whatever those fields held before.
                bizcard.UserProperties.Item("NSAccountID").Value = SalesOutlookRecipientsEnum.UserProperties("NSAccountID").Value
                bizcard.userproperties.item("NSContactID").value = SalesOutlookRecipientsEnum.UserProperties("NSContactID").Value
                bizcard.userproperties.item("NSOppID").value = SalesOutlookRecipientsEnum.UserProperties("NSOppID").Value
                ' Outlook assigns EntryID only once an item has been saved, so a task that was
                ' never saved keeps its generated TaskID.
                If bizcard.entryid <> "" Then bizcard.userproperties.item("TaskID").value = bizcard.entryid

            End If

        End If
    End Sub

#End Region

#Region "Contact Button"
    ''' <summary>
    ''' Lets the user pick a contact from the "Account Contacts" subfolder of the profile folder. It
    ''' fills in the account fields from the contact as well as the contact fields.
    ''' </summary>
    Private Sub ContactButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContactButton.Click
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctprofilefolder As Outlook.Folder = Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim selector As Object

        On Error Resume Next
        Dim bizcard As Outlook.TaskItem = Me.OutlookItem

        ' The variable is reassigned to the subfolder. The picker's folder ID and the store ID
        ' used for the lookup below both come from this subfolder, not from the profile folder.
        acctprofilefolder = acctprofilefolder.Folders("Account Contacts")
        selector = CreateObject("ContactList.List")
        selector.storeid = sSalesOutlookStoreID
        selector.folderid = acctprofilefolder.EntryID
        selector.searchany("Contacts", "Contact List")
        Dim Temp(1, 1) As Object

        If Not selector.DialogCancel Then
            Temp = selector.slist
            If Temp(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                ' Leaving here skips the reference clearing at the end of the method.
                Exit Sub
            Else
                Dim ContactEntryID = Temp(0, 7)
                ' The record is typed as a ContactItem, so the name and company come from the
                ' contact's built-in fields, while the IDs come from its user properties.
                Dim SalesOutlookRecipientsEnum As Outlook.ContactItem = Outlook_Addin.SalesOutlook_AddIn.Application.Session.GetItemFromID(ContactEntryID, acctprofilefolder.StoreID)

                ' The account name is taken from the contact's CompanyName, not from a stored
                ' account property.
                bizcard.UserProperties.Find("Account Name").Value = SalesOutlookRecipientsEnum.CompanyName
                bizcard.UserProperties.Find("AccountID").Value = SalesOutlookRecipientsEnum.UserProperties("AccountID").Value
                ' The first and last names are joined with one space, so "Ana" and "Ruiz" give
                ' "Ana Ruiz". A blank part leaves a leading or trailing space.
                bizcard.UserProperties.Find("Contact Name").Value = SalesOutlookRecipientsEnum.FirstName & " " & SalesOutlookRecipientsEnum.LastName
                bizcard.UserProperties.Find("ContactID").Value = SalesOutlookRecipientsEnum.UserProperties("ContactID").Value
                bizcard.UserProperties.Find("Account Manager").Value = SalesOutlookRecipientsEnum.UserProperties("Account Manager").Value
                bizcard.UserProperties.Find("Team").Value = SalesOutlookRecipientsEnum.UserProperties("Team").Value
                bizcard.UserProperties.Find("Alignment").Value = SalesOutlookRecipientsEnum.UserProperties("Alignment").Value
                bizcard.UserProperties.Item("NSAccountID").Value = SalesOutlookRecipientsEnum.UserProperties("NSAccountID").Value
                bizcard.userproperties.item("NSContactID").value = SalesOutlookRecipientsEnum.UserProperties("NSContactID").Value
                bizcard.userproperties.item("NSOppID").value = SalesOutlookRecipientsEnum.UserProperties("NSOppID").Value
                If bizcard.entryid <> "" Then bizcard.userproperties.item("TaskID").value = bizcard.entryid

                ' The labels show the values just written, rebuilt from the same contact fields.
                AccountName.Text = SalesOutlookRecipientsEnum.CompanyName
                ContactName.Text = SalesOutlookRecipientsEnum.FirstName & " " & SalesOutlookRecipientsEnum.LastName
            End If

        End If
        bizcard = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(bizcard)
    End Sub
#End Region

#Region "Opportunity Button"
    ''' <summary>
    ''' Lets the user pick an opportunity from the "Opportunities" subfolder. It copies the
    ''' opportunity's account, contact and opportunity fields, so one pick fills three of the four
    ''' links.
    ''' </summary>
    Private Sub OppButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OppButton.Click
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctprofilefolder As Outlook.Folder = Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim selector As Object

        On Error Resume Next
        Dim bizcard As Outlook.TaskItem = Me.OutlookItem

        acctprofilefolder = acctprofilefolder.Folders("Opportunities")
        selector = CreateObject("ContactList.List")
        selector.storeid = sSalesOutlookStoreID
        selector.folderid = acctprofilefolder.EntryID
        ' The same picker is reused. The two arguments passed here label the list and what it
        ' searches for.
        selector.searchany("Opportunities", "Opportunity List")
        Dim Temp(1, 1) As Object

        If Not selector.DialogCancel Then
            Temp = selector.slist
            If Temp(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
                Exit Sub
            Else
                ' As in the other buttons, column 7 of the first row holds the entry ID of the
                ' chosen record.
                Dim selectedentryid = Temp(0, 7)
                Dim SalesOutlookRecipientsEnum As Outlook.PostItem = Outlook_Addin.SalesOutlook_AddIn.Application.Session.GetItemFromID(selectedentryid, acctprofilefolder.StoreID)

                bizcard.UserProperties.Find("Account Name").Value = SalesOutlookRecipientsEnum.UserProperties("Account Name").Value
                bizcard.UserProperties.Find("AccountID").Value = SalesOutlookRecipientsEnum.UserProperties("AccountID").Value
                bizcard.UserProperties.Find("Contact Name").Value = SalesOutlookRecipientsEnum.UserProperties("Contact Name").Value
                bizcard.UserProperties.Find("ContactID").Value = SalesOutlookRecipientsEnum.UserProperties("ContactID").Value
                bizcard.UserProperties.Find("Account Manager").Value = SalesOutlookRecipientsEnum.UserProperties("Account Manager").Value
                bizcard.UserProperties.Find("Team").Value = SalesOutlookRecipientsEnum.UserProperties("Team").Value
                bizcard.UserProperties.Find("Alignment").Value = SalesOutlookRecipientsEnum.UserProperties("Alignment").Value
                ' Only this button and the showing handler write the opportunity name and OppID.
                ' Opportunity_LinkClicked searches for the record by this OppID value.
                bizcard.UserProperties.Find("Opportunity Name").Value = SalesOutlookRecipientsEnum.UserProperties("Opportunity Name").Value
                bizcard.UserProperties.Find("OppID").Value = SalesOutlookRecipientsEnum.UserProperties("OppID").Value
                bizcard.UserProperties.Item("NSAccountID").Value = SalesOutlookRecipientsEnum.UserProperties("NSAccountID").Value
                bizcard.userproperties.item("NSContactID").value = SalesOutlookRecipientsEnum.UserProperties("NSContactID").Value
                bizcard.userproperties.item("NSOppID").value = SalesOutlookRecipientsEnum.UserProperties("NSOppID").Value
                If bizcard.entryid <> "" Then bizcard.userproperties.item("TaskID").value = bizcard.entryid

                ' The labels are read back from the opportunity record rather than from the task,
                ' so they show its values even if a write to the task was skipped.
                AccountName.Text = SalesOutlookRecipientsEnum.UserProperties.Find("Account Name").Value
                ContactName.Text = SalesOutlookRecipientsEnum.UserProperties.Find("Contact Name").Value
                OppName.Text = SalesOutlookRecipientsEnum.UserProperties.Find("Opportunity Name").Value
            End If
        End If
        bizcard = Nothing
        System.Runtime.InteropServices.Marshal.ReleaseComObject(bizcard)

    End Sub

#End Region

#Region "Inquiry Button"
    ''' <summary>
    ''' Lets the user pick an inquiry from the "Customer Service" subfolder. It copies account,
    ''' contact and inquiry fields, but leaves the opportunity name and OppID as they are.
    ''' </summary>
    Private Sub InquiryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InquiryButton.Click
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctprofilefolder As Outlook.Folder = Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim selector As Object

        On Error Resume Next
        Dim bizcard As Outlook.TaskItem = Me.OutlookItem

        acctprofilefolder = acctprofilefolder.Folders("Customer Service")
        selector = CreateObject("ContactList.List")
        selector.storeid = sSalesOutlookStoreID
        selector.folderid = acctprofilefolder.EntryID
        ' The first argument is the folder name used above, and the second labels the list shown
        ' to the user.
        selector.searchany("Customer Service", "Inquiry List")
        Dim Temp(1, 1) As Object

        If Not selector.DialogCancel Then
            Temp = selector.slist
            If Temp(0, 0) = "" Then
                MsgBox("Name cannot be blank, Please try again.", MsgBoxStyle.Exclamation, "SalesOutlook")
            Else
                Dim selectedentryid = Temp(0, 7)
                Dim SalesOutlookRecipientsEnum As Outlook.PostItem = Outlook_Addin.SalesOutlook_AddIn.Application.Session.GetItemFromID(selectedentryid, acctprofilefolder.StoreID)

                bizcard.UserProperties.Find("Account Name").Value = SalesOutlookRecipientsEnum.UserProperties("Account Name").Value
                bizcard.UserProperties.Find("AccountID").Value = SalesOutlookRecipientsEnum.UserProperties("AccountID").Value
                bizcard.UserProperties.Find("Contact Name").Value = SalesOutlookRecipientsEnum.UserProperties("Contact Name").Value
                bizcard.UserProperties.Find("ContactID").Value = SalesOutlookRecipientsEnum.UserProperties("ContactID").Value
                ' The inquiry name comes from the record's Subject, not from a user property.
                ' Inquiry ID, on the next line, is a user property.
                bizcard.UserProperties.Find("Inquiry Name").Value = SalesOutlookRecipientsEnum.Subject
                bizcard.UserProperties.Find("Inquiry ID").Value = SalesOutlookRecipientsEnum.UserProperties("Inquiry ID").Value
                bizcard.UserProperties.Find("Account Manager").Value = SalesOutlookRecipientsEnum.UserProperties("Account Manager").Value
                bizcard.UserProperties.Find("Team").Value = SalesOutlookRecipientsEnum.UserProperties("Team").Value
                bizcard.UserProperties.Find("Alignment").Value = SalesOutlookRecipientsEnum.UserProperties("Alignment").Value
                bizcard.UserProperties.Item("NSAccountID").Value = SalesOutlookRecipientsEnum.UserProperties("NSAccountID").Value
                bizcard.userproperties.item("NSContactID").value = SalesOutlookRecipientsEnum.UserProperties("NSContactID").Value
                ' NSOppID is still copied from the inquiry record, even though the opportunity
                ' name and OppID are not touched.
                bizcard.userproperties.item("NSOppID").value = SalesOutlookRecipientsEnum.UserProperties("NSOppID").Value
                If bizcard.entryid <> "" Then bizcard.userproperties.item("TaskID").value = bizcard.entryid

                AccountName.Text = SalesOutlookRecipientsEnum.UserProperties.Find("Account Name").Value
                ContactName.Text = SalesOutlookRecipientsEnum.UserProperties.Find("Contact Name").Value
                ' As in the write above, the inquiry label shows the record's Subject.
                InquiryName.Text = SalesOutlookRecipientsEnum.Subject
            End If
        End If
    End Sub

#End Region

#Region "Followup Task"
    ''' <summary>
    ''' Makes a follow-up task by copying the current task, which carries all its user properties,
    ''' and opens the copy for editing.
    ''' </summary>
    Private Sub FollowUpTask_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FollowUpTask.Click
        On Error Resume Next
        ' Copy creates a new item, so the copy has an EntryID of its own that differs from the
        ' original's.
        Dim ItemCopy As Outlook.TaskItem = OutlookItem.Copy
        ' The copy is fetched again by its EntryID, and that fetched item is the one that gets
        ' changed and displayed.
        Dim MyNewItem As Outlook.TaskItem = Outlook_Addin.SalesOutlook_AddIn.Application.Session.GetItemFromID(ItemCopy.EntryID)
        ' Giving the copy its own EntryID as its TaskID keeps it from sharing the original's
        ' TaskID.
        MyNewItem.userproperties.item("TaskID").value = MyNewItem.EntryID
        MyNewItem.Display()
        MyNewItem = Nothing
        ItemCopy = Nothing

    End Sub
#End Region

#Region "LinkLabels"
    ''' <summary>
    ''' Opens the account record linked to the task. It finds the record by the task's AccountID in
    ''' the account profile folder, which is where Account_Click picks accounts from.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        ' Items.Find takes a filter of the form [AccountID] = 'value' and returns the first match,
        ' or Nothing when none matches. This handler has no error handler, so a failure anywhere
        ' here raises an exception.
        Dim acctrecord As Outlook.PostItem = CType(CType(CType(Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID), Outlook.MAPIFolder), Outlook.Folder).Items.Find("[AccountID] = '" & OutlookItem.userproperties("AccountID").value & "'"), Outlook.PostItem)
        If acctrecord IsNot Nothing Then acctrecord.Display()
    End Sub

    ''' <summary>
    ''' Opens the contact linked to the task by ContactID. It looks in "Account Contacts" first and
    ''' then in a "Leads" folder.
    ''' </summary>
    Private Sub Contact_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Contact.LinkClicked
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctProfilefolder As Outlook.Folder = Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim ContactRecord As Outlook.ContactItem = acctProfilefolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & Me.OutlookItem.userproperties("ContactID").value & "'")

        ' TypeName returns "Nothing" when Find found no match, so the check works like Is Nothing.
        If TypeName(ContactRecord) = "Nothing" Then
            ' Leads sits beside the profile folder under its parent, not inside it.
            ContactRecord = acctProfilefolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & Me.OutlookItem.userproperties("ContactID").value & "'")
        End If
        If ContactRecord IsNot Nothing Then ContactRecord.Display()
        ContactRecord = Nothing

    End Sub

    ''' <summary>
    ''' Opens the opportunity record whose OppID matches the one stored on the task, searching the
    ''' "Opportunities" subfolder that OppButton_Click picks from.
    ''' </summary>
    Private Sub Opportunity_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Opportunity.LinkClicked
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctProfilefolder As Outlook.Folder = Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim opptyrecord As Outlook.PostItem = acctProfilefolder.Folders("Opportunities").Items.Find("[OppID] = '" & Me.OutlookItem.userproperties("OppID").value & "'")

        If opptyrecord IsNot Nothing Then opptyrecord.Display()
    End Sub

    ''' <summary>
    ''' Opens the inquiry record in "Customer Service" by matching its "Inquiry ID" property. The
    ''' field name has a space, which is why it is written in brackets in the filter.
    ''' </summary>
    Private Sub Inquiry_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Inquiry.LinkClicked
        Dim Application As Outlook.Application = Outlook_Addin.SalesOutlook_AddIn.Application
        Dim RegAccess As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim sAcctProfileFolderID As String = Convert.ToString(RegAccess.GetValue("AccountProfileFolderID"))
        Dim sSalesOutlookStoreID As String = Convert.ToString(RegAccess.GetValue("SalesOutlookStoreID"))
        RegAccess.Close()
        Dim acctProfilefolder As Outlook.Folder = Application.Session.GetFolderFromID(sAcctProfileFolderID, sSalesOutlookStoreID)
        Dim inquiryrecord As Outlook.PostItem = acctProfilefolder.Folders("Customer Service").Items.Find("[Inquiry ID] = '" & Me.OutlookItem.userproperties("Inquiry ID").value & "'")

        If inquiryrecord IsNot Nothing Then inquiryrecord.Display()

    End Sub
#End Region


End Class
