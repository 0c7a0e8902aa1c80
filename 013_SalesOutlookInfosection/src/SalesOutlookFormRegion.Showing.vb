Imports Microsoft.Office.Interop.Outlook
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

' The region's state and its filling step: when the region shows below a mail, the sender is
' looked up among the Account Contacts (then the Leads) of the SalesOutlook store, as the side
' panel (002) does on a selection change, and the contact, account and their IDs are set.
Partial Public Class SalesOutlookFormRegion

    ' The SalesOutlook store's Account Profiles folder and whether desktop search (ci_phrasematch) is on.
    Private Masterkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
    Private FolderID As String = Convert.ToString(Masterkey.GetValue("AccountProfileFolderID"))
    Private StoreID As String = Convert.ToString(Masterkey.GetValue("SalesOutlookStoreID"))
    Private FTI As Integer = Val(Masterkey.GetValue("EnableDesktopSearch", 0))

    Private MyCurrentAccountID As String = ""
    Private MyCurrentContactID As String = ""
    Private MyCurrentOpptID As String = ""
    Private Myd As String = ""
    Private mycurrentitemid As String = ""
    Private myemail As String = ""
    Private mybody As String = ""
    Private myFilter As String = ""
    Private selectionchanged As Boolean = False
    ' set once the related-items tree is built for this region
    Private mousehovered As Boolean = False

    Private hostfolder As Outlook.MAPIFolder = Nothing
    Private mycontact As Outlook.ContactItem = Nothing
    ' the mail shown; the inquiry preview reuses it for the item it shows
    Private myitem As Object = Nothing
    Private myform As New ViewItem

    Private Sub SalesOutlookFormRegion_FormRegionShowing(sender As Object, e As EventArgs) Handles MyBase.FormRegionShowing
        ' A missing folder, property or recipient skips only its statement and leaves the field blank.
        On Error Resume Next
        Dim items As Outlook.Items = Nothing
        myitem = Me.OutlookItem

        ' For mail the user sent, the first recipient is the person to look up.
        If UCase(Globals.ThisAddIn.Application.Session.CurrentUser.Address) = UCase(myitem.SenderEmailAddress) Then
            myemail = myitem.Recipients(1).Address
            LinkLabel1.Text = myitem.Recipients(1).Name
        ElseIf myitem.SenderEmailType = "EX" Then
            Dim oitem = CreateObject("SalesOutlookOMG.SafeMailItem")
            oitem.Item = myitem
            myemail = oitem.Sender.SMTPAddress
            LinkLabel1.Text = myitem.SenderName
        Else
            myemail = myitem.SenderEmailAddress
            LinkLabel1.Text = myitem.SenderName
        End If
        mybody = myitem.Body
        Label6.Text = myemail

        hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)
        If myemail <> "" Then
            Dim safesender As String = Replace(myemail, "'", "''")
            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" ci_phrasematch '" & safesender & "' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" ci_phrasematch '" & safesender & "' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" ci_phrasematch '" & safesender & "'"
            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & safesender & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & safesender & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & safesender & "%'"
            End If
            ' Account Contacts first; Leads, beside the Account Profiles folder, only if it finds nothing.
            items = hostfolder.Folders("Account Contacts").Items.Restrict(myFilter)
            If items.Count = 0 Then items = hostfolder.Parent.Folders("Leads").Items.Restrict(myFilter)
        End If

        If TypeName(items) <> "Nothing" AndAlso items.Count > 0 Then
            mycontact = items.Item(1)
            LinkLabel1.Text = mycontact.FullName
            LinkLabel3.Text = mycontact.CompanyName
            mycurrentitemid = mycontact.EntryID
            CurrentAID.Text = mycontact.UserProperties.Item("AccountID").Value
            CurrentCID.Text = mycontact.UserProperties.Item("ContactID").Value
            ' a known sender needs no new contact
            PictureBox1.Visible = False
        End If
    End Sub

    Private Sub SalesOutlookFormRegion_FormRegionClosed(sender As Object, e As EventArgs) Handles MyBase.FormRegionClosed
        myform.Dispose()
    End Sub

    Partial Public Class SalesOutlookFormRegionFactory

        ' The region shows on a mail only where a SalesOutlook store is set up.
        Private Sub SalesOutlookFormRegionFactory_FormRegionInitializing(sender As Object, e As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs) Handles Me.FormRegionInitializing
            Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
            e.Cancel = Convert.ToString(key.GetValue("AccountProfileFolderID")) = ""
        End Sub
    End Class
End Class
