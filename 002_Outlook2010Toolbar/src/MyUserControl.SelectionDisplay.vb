' Shows, in an Outlook custom task pane, the account, contact, lead or opportunity record that
' matches whatever is selected in the active explorer. Field initializers read folder, store and
' search-mode settings from one registry key under the current user, then the constructor switches
' Masterkey to a second key for panel size, and that key is closed on dispose. On each
' SelectionChange the handler clears the old state, builds a filter from the selected mail's
' address or the selected record's ID property, and restricts the matching folder. The first match
' fills the labels and the current-ID fields. ReturnFolderFromPath resolves a path against the
' parent of the configured folder, and the toolstrip label collapses or restores the pane.
Imports Microsoft.Office.Interop.Outlook
Imports System.Environment
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms.Form

Imports System.IO
Imports System.Data.SqlClient
Imports System.Data
Imports System

Imports sdot = Microsoft.Office.Tools
Imports Microsoft.Win32
Imports System.Net.Mail


Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Holds the body of the last selected mail item. It is reset to empty at the start of every
    ''' selection change, so it never carries text over from an earlier item.
    ''' </summary>
    Private mybody As [String] = ""
    Private NoteIDs As New List(Of String)
    Private OppIDs As New List(Of String)
    Private CSIDs As New List(Of String)
    Private SnIDs As New List(Of String)

    ''' <summary>
    ''' Declared WithEvents so olExplore_SelectionChange is wired to it. It is bound once, to
    ''' whichever explorer is active when the control is created.
    ''' </summary>
    Public WithEvents olExplore As Outlook.Explorer = Globals.ThisAddIn.Application.ActiveExplorer()

    Private olapp As Outlook.Application = Globals.ThisAddIn.Application

    ''' <summary>
    ''' CreateSubKey opens the key, or creates it if it does not exist, so the GetValue calls below
    ''' receive a key object even on first run.
    ''' </summary>
    Private Masterkey As Microsoft.Win32.RegistryKey = _
          Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

    ''' <summary>
    ''' These initializers run before the constructor body, so they read this first key before New
    ''' closes it and reassigns Masterkey. Together they are the folder and store IDs used to
    ''' resolve hostfolder.
    ''' </summary>
    Dim FolderID As String = Convert.ToString(Masterkey.GetValue("AccountProfileFolderID"))
    Dim StoreID As String = Convert.ToString(Masterkey.GetValue("SalesOutlookStoreID"))

    ''' <summary>
    ''' These four fields hold the IDs of the record currently shown. Each selection change clears
    ''' them, and only the branch that finds a match refills them.
    ''' </summary>
    Dim mycurrentitemid As String = ""
    Dim MyCurrentAccountID As String = ""
    Dim MyCurrentContactID As String = ""
    Dim MyCurrentOpptID As String = ""

    Private mycontact As ContactItem = Nothing
    Private mypost As PostItem = Nothing
    Dim myFilter As String = ""

    Dim Myd As String = ""

    ''' <summary>
    ''' Cached root folder for lookups. It is resolved lazily on the first selection change and then
    ''' reused for later events.
    ''' </summary>
    Private hostfolder As Outlook.MAPIFolder = Nothing
    ''' <summary>
    ''' Remembered pane width used when the pane is expanded again. It is 300 until the pane has
    ''' been collapsed once.
    ''' </summary>
    Dim mywidth As Integer = 300
    Dim mywHeight As Integer = 260
    Dim selectionchanged As Boolean = False
    Dim FirstRUn As Integer = 0
    ''' <summary>
    ''' When this is 1, filters use ci_phrasematch. Any other value, including 0 for a missing
    ''' registry value, falls back to equality or Like matching.
    ''' </summary>
    Dim FTI As Integer = Convert.ToInt16(Masterkey.GetValue("EnableDesktopSearch"))

    Dim myform As New ViewItem
    Dim myitem As MailItem = Nothing
    Dim myemail As [String] = ""
    Dim myname As [String] = ""

    Public Sub New()
        InitializeComponent()
        ' Closes the settings key and reopens a second key that holds the saved panel size.
        ' Masterkey keeps this second key until the control is disposed.
        Masterkey.Close()
        Masterkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        Dim mytempHH As String = Convert.ToDouble(Masterkey.GetValue("SidePanelHeight"))
        Dim mytempWW As String = Convert.ToDouble(Masterkey.GetValue("SidePanelWidth"))
        If mytempHH > 0 Then
            SplitContainer1.SplitterDistance = mytempHH
        End If
        If mytempWW > 0 Then
            Me.Width = mytempWW
        Else
            Me.Width = 300
        End If

        ' Add any initialization after the InitializeComponent() call. 
        Dim DPI As Single
        Using g As System.Drawing.Graphics = CreateGraphics()
            DPI = g.DpiX
        End Using

        If DPI = 96 OrElse DPI = 150 Then

        End If

        Dim ScreenWidth As Single = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        Dim ScreenHeight As Single = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height


    End Sub

    ''' <summary>
    ''' Takes the parent of the folder named by the registry IDs as its base. A path such as "A\B"
    ''' is split into "A" and "B" and walked one child level at a time, giving
    ''' parent.Folders("A").Folders("B"). A name with no backslash resolves one child directly.
    ''' </summary>
    Function ReturnFolderFromPath(ByVal RootPath As String) As Outlook.MAPIFolder
        ' code assumes that IF it has a \ in it - that it assumes that this is indeed a path
        'nd will be iterated
        'otherwise - it can handle the singular folder most effectively

        On Error Resume Next
        Dim myarray

        Dim fd As Outlook.MAPIFolder
        Dim myfolder As MAPIFolder, i As Long

        Dim Masterkeynew As Microsoft.Win32.RegistryKey = _
              Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim FolderIDnew As String = Convert.ToString(Masterkeynew.GetValue("AccountProfileFolderID"))
        Dim StoreIDnew As String = Convert.ToString(Masterkeynew.GetValue("SalesOutlookStoreID"))

        ' The key is closed right after reading, so this function holds no registry handle once it
        ' has the two IDs.
        Masterkeynew.Close()
        Dim Fo As Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderIDnew, StoreIDnew)
        myfolder = Fo.Parent()

        If InStr(1, RootPath, "\") > 0 Then
            myarray = Split(RootPath, "\")
            For i = 0 To UBound(myarray)
                myfolder = myfolder.Folders(myarray(i))
            Next
        Else
            myfolder = myfolder.Folders(RootPath)
        End If

        fd = myfolder
        myfolder = Nothing
        Return fd

    End Function

    ''' <summary>
    ''' Every error in this handler is skipped line by line. A failed lookup therefore leaves the
    ''' locals at their empty defaults rather than aborting the refresh of the panel.
    ''' </summary>
    Private Sub olExplore_SelectionChange() Handles olExplore.SelectionChange
        On Error Resume Next

        Dim appdatafolder = Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook\"
        Dim AuditFile As String = String.Format(appdatafolder + "SidePanel.log")

        Dim accountName As [String] = ""
        Dim city As [String] = ""
        Dim st As [String] = ""
        Dim street As [String] = ""
        Dim zip As [String] = ""
        Dim phone As [String] = ""
        Dim mobile As [String] = ""
        Dim sender As [String] = ""
        Dim first As [String] = ""
        Dim items As Outlook.Items

        ' These steps wipe every value from the previous selection before any lookup runs. A
        ' selection that finds nothing therefore cannot show stale details.
        selectionchanged = True
        myFilter = ""
        Label7.Text = ""
        TextBox1.Text = ""
        ComboBox1.Visible = False
        ComboBox1.Text = ""
        PictureBox8.Visible = False
        If TreeView1.Nodes.Count > 0 Then TreeView1.Nodes.Clear()
        mycurrentitemid = ""
        MyCurrentOpptID = ""
        MyCurrentContactID = ""
        MyCurrentAccountID = ""

        mybody = ""

        ' With nothing selected, the labels are emptied and the handler stops before it touches
        ' Selection(1).
        If olExplore.Selection.Count = 0 Then
            LinkLabel1.Text = ""
            Label2.Text = ""
            LinkLabel3.Text = ""
            Label3.Text = ""
            Label4.Text = ""
            Label5.Text = ""
            Label6.Text = ""
            Myd = ""
            Exit Sub
        End If

        ' The Inbox, by its localized name, and the four record folders always show the pane. Any
        ' other folder shows it only if the folder holds mail; otherwise the pane is hidden and
        ' the handler stops.
        Select Case olExplore.CurrentFolder.Name

            Case Globals.ThisAddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Name, "Account Profiles", "Account Contacts", "Opportunities", "Leads"

                ThisAddIn.myCustomTaskPane.Visible = True

            Case Else
                If olExplore.CurrentFolder.DefaultItemType = OlItemType.olMailItem Then
                    ThisAddIn.myCustomTaskPane.Visible = True
                    ' the above will restrict only to show the Panel above for e-mail items (as we go forward in this)
                Else
                    ThisAddIn.myCustomTaskPane.Visible = False
                    Exit Sub
                End If

        End Select

        If olExplore.CurrentFolder.DefaultItemType = OlItemType.olMailItem Then

            ' Selection is 1-based, so only the first selected item is examined when several are
            ' selected.
            myitem = olExplore.Selection(1)


            ' The comparison ignores case. When the current user sent the message, the first
            ' recipient is treated as the other party, so sent mail looks up the person it went
            ' to.
            If UCase(Globals.ThisAddIn.Application.Session.CurrentUser.Address) = UCase(myitem.SenderEmailAddress) Then
                sender = myitem.Recipients(1).Address
                myname = myitem.Recipients(1).Name

            ElseIf myitem.SenderEmailType = "EX" Then
                ' the below is to handle e-mail forwards to other e-mail boxes (which typically appear as EX)

                Dim oitem = CreateObject("SalesOutlookOMG.SafeMailItem")
                ' The wrapper created by ProgID is given the item and is used only to read an SMTP
                ' address for senders whose address type is EX.
                oitem.item = myitem
                sender = oitem.Sender.SMTPAddress
                myname = myitem.SenderName
            Else
                sender = myitem.SenderEmailAddress
                myname = myitem.SenderName
            End If

            mybody = myitem.Body

            LinkLabel1.Text = myname
            Label2.Text = sender

        End If

        ' TypeName returns "Nothing" for a null reference, so the host folder is fetched from the
        ' stored IDs only once.
        If TypeName(hostfolder) = "Nothing" Then
            hostfolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

        End If


        items = Nothing

        ' Address lookup runs only in folders whose default class is IPM.Note and only when a
        ' sender address was found.
        If (olExplore.CurrentFolder.DefaultMessageClass = "IPM.Note" And sender <> "") Then

            Dim safesender As [String] = Replace(sender, "'", "''")
            ' The filter checks the same address against three contact properties joined by OR.
            ' Phrase matching is used when FTI is 1; otherwise a Like pattern with a wildcard on
            ' each side matches any value that contains the address.
            If FTI = 1 Then
                myFilter = "@SQL=""" + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" + """ ci_phrasematch '" + safesender & "' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" ci_phrasematch '" + safesender & "' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" ci_phrasematch '" + safesender + "'"
            Else
                myFilter = "@SQL=""" + "http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f" + """ Like '%" & safesender & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & safesender & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & safesender & "%'"


            End If

            System.IO.File.AppendAllText(AuditFile, "Looking for " & myFilter & vbCrLf)

            ' Contacts are searched first in the "Account Contacts" child of the host folder.
            ' Leads are searched only if that returns nothing, and in the "Leads" folder beside
            ' the host folder under its parent.
            items = hostfolder.Folders("Account Contacts").items.Restrict(myFilter)

            If items.Count > 0 Then
                System.IO.File.AppendAllText(AuditFile, "Found Contact " & items.Item(1).subject & vbCrLf)
            End If


            If items.Count = 0 Then
                items = hostfolder.Parent.Folders("Leads").Items.Restrict(myFilter)

                If items.Count > 0 Then
                    System.IO.File.AppendAllText(AuditFile, "Found Lead " & items.Item(1).subject & vbCrLf)
                End If


            End If

            If items.Count = 0 Then

                System.IO.File.AppendAllText(AuditFile, "***NOT Found*** " & sender & vbCrLf)


            End If

            If items.Count > 0 And sender <> "" Then

                ' Only the first match is used, even when several contacts share the address.
                mycontact = items.Item(1)
                accountName = mycontact.CompanyName
                System.IO.File.AppendAllText(AuditFile, "Company " + accountName + vbCrLf)

                first = mycontact.FullName
                phone = mycontact.BusinessTelephoneNumber
                mobile = mycontact.MobileTelephoneNumber

                street = mycontact.BusinessAddressStreet
                city = mycontact.BusinessAddressCity
                System.IO.File.AppendAllText(AuditFile, "City " + city + vbCrLf)

                st = mycontact.BusinessAddressState
                zip = mycontact.BusinessAddressPostalCode
                Dim myCountry As [String] = mycontact.BusinessAddressCountry

                mycurrentitemid = mycontact.EntryID

                ' AccountID and ContactID are read from user properties. Myd mirrors the contact
                ' ID so it is cleared and set together with the other IDs.
                MyCurrentAccountID = mycontact.UserProperties.Item("AccountID").Value


                MyCurrentContactID = mycontact.UserProperties.Item("ContactID").Value

                Myd = mycontact.UserProperties.Item("ContactID").Value


            Else
                ' PictureBox8 is shown whenever no contact or lead matched the address.
                PictureBox8.Visible = True

            End If
        End If

        ' In the record folders, the selected item is looked up again by its own ID property, and
        ' the first result supplies the displayed values.
        If olExplore.CurrentFolder.Name = "Account Profiles" Then
            mypost = olExplore.Selection(1)


            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" ci_phrasematch '" & mypost.UserProperties.Item("AccountID").Value & "'"
            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountID"" = '" & mypost.UserProperties.Item("AccountID").Value & "'"
            End If

            ' Account profiles are searched among the host folder's own items, not in a subfolder.
            items = hostfolder.Items.Restrict(myFilter)

            If items.Count > 0 Then

                mypost = items.Item(1)
                accountName = mypost.UserProperties.Item("Account Name").Value
                System.IO.File.AppendAllText(AuditFile, "Account Folder - Company " & accountName & vbCrLf)
                phone = mypost.UserProperties.Item("AccountPhone").Value
                mobile = ""

                street = mypost.UserProperties.Item("AccountAddress1").Value
                city = mypost.UserProperties.Item("AccountCity").Value
                System.IO.File.AppendAllText(AuditFile, "Account Folder - City " & city & vbCrLf)

                st = mypost.UserProperties.Item("AccountState").Value
                zip = mypost.UserProperties.Item("Accountzip").Value
                Dim myCountry As [String] = mypost.UserProperties.Item("AccountCountry").Value

                mycurrentitemid = mypost.EntryID

                MyCurrentAccountID = mypost.UserProperties.Item("AccountID").Value
                MyCurrentContactID = ""
                MyCurrentOpptID = ""

                Myd = ""

                ' An account has no single person, so the name and address labels set earlier are
                ' cleared.
                LinkLabel1.Text = ""
                Label2.Text = ""

            End If

        End If


        If olExplore.CurrentFolder.Name = "Account Contacts" Then
            mycontact = olExplore.Selection(1)

            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" ci_phrasematch '" & mycontact.UserProperties.Item("ContactID").Value & "'"
            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & mycontact.UserProperties.Item("ContactID").Value & "'"
            End If

            ' The result count is checked in two separate tests, so exactly one of the two log
            ' lines is written for each lookup.
            items = hostfolder.Folders("Account Contacts").Items.Restrict(myFilter)

            If items.Count = 0 Then
                ' Reached only when nothing matched, so the filter is logged instead of an item.
                System.IO.File.AppendAllText(AuditFile, "Did not find Contact " & myFilter & vbCrLf)
            End If

            If items.Count > 0 Then

                System.IO.File.AppendAllText(AuditFile, "Account - Found Contact " & items.Item(1).subject & vbCrLf)
                mycontact = items.Item(1)
                accountName = mycontact.CompanyName
                System.IO.File.AppendAllText(AuditFile, "Contact Folder - Company " & accountName & vbCrLf)
                Dim fullname = mycontact.FullName
                phone = mycontact.BusinessTelephoneNumber
                mobile = mycontact.MobileTelephoneNumber

                street = mycontact.BusinessAddressStreet
                city = mycontact.BusinessAddressCity
                System.IO.File.AppendAllText(AuditFile, "Contact Folder - City " & city & vbCrLf)

                st = mycontact.BusinessAddressState
                zip = mycontact.BusinessAddressPostalCode
                Dim myCountry As [String] = mycontact.BusinessAddressCountry

                mycurrentitemid = mycontact.EntryID

                MyCurrentAccountID = mycontact.UserProperties.Item("AccountID").Value
                MyCurrentContactID = mycontact.UserProperties.Item("ContactID").Value

                Myd = mycontact.UserProperties.Item("ContactID").Value

                LinkLabel1.Text = mycontact.FullName
                Label2.Text = mycontact.Email1Address

            End If


        End If

        If olExplore.CurrentFolder.Name = "Leads" Then

            mycontact = olExplore.Selection(1)


            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" ci_phrasematch '" & mycontact.UserProperties.Item("ContactID").Value & "'"

            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & mycontact.UserProperties.Item("ContactID").Value & "'"

            End If
            ' Leads are searched in the current folder itself rather than under hostfolder.
            items = olExplore.CurrentFolder.Items.Restrict(myFilter)

            If items.Count > 0 Then

                mycontact = items.Item(1)
                accountName = mycontact.CompanyName
                Dim fullname = mycontact.FullName
                phone = mycontact.BusinessTelephoneNumber
                mobile = mycontact.MobileTelephoneNumber

                street = mycontact.BusinessAddressStreet
                city = mycontact.BusinessAddressCity

                st = mycontact.BusinessAddressState
                zip = mycontact.BusinessAddressPostalCode
                Dim myCountry As [String] = mycontact.BusinessAddressCountry

                mycurrentitemid = mycontact.EntryID

                ' A lead carries no account, so the account ID stays empty while the contact ID is
                ' filled.
                MyCurrentAccountID = ""
                MyCurrentContactID = mycontact.UserProperties.Item("ContactID").Value

                Myd = mycontact.UserProperties.Item("ContactID").Value

                LinkLabel1.Text = mycontact.FullName
                Label2.Text = mycontact.Email1Address

            End If

        End If

        If olExplore.CurrentFolder.Name = "Opportunities" Then
            mypost = olExplore.Selection(1)

            If FTI = 1 Then
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/OppID"" ci_phrasematch '" & mypost.UserProperties.Item("OppID").Value & "'"
            Else
                myFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/OppID"" = '" & mypost.UserProperties.Item("OppID").Value & "'"
            End If

            items = hostfolder.Folders("Opportunities").Items.Restrict(myFilter)

            If items.Count > 0 Then

                mypost = items.Item(1)
                accountName = mypost.UserProperties.Item("Account Name").Value
                Dim fullname As [String] = mypost.UserProperties.Item("Contact Name").Value
                phone = mypost.UserProperties.Item("PhoneAddressInfo").Value
                mobile = mypost.UserProperties.Item("MobileAddressInfo").Value

                street = mypost.UserProperties.Item("StreetAddressInfo").Value
                city = mypost.UserProperties.Item("CityAddressInfo").Value

                st = mypost.UserProperties.Item("StateAddressInfo").Value
                zip = mypost.UserProperties.Item("ZipAddressInfo").Value


                mycurrentitemid = mypost.EntryID

                MyCurrentAccountID = mypost.UserProperties.Item("AccountID").Value
                MyCurrentContactID = mypost.UserProperties.Item("ContactID").Value
                ' This is the only branch that sets MyCurrentOpptID. Every other path leaves it
                ' empty from the reset at the start of the handler.
                MyCurrentOpptID = mypost.UserProperties.Item("OppID").Value

                Myd = mypost.UserProperties.Item("ContactID").Value

                LinkLabel1.Text = mypost.UserProperties.Item("Contact Name").Value
                Label2.Text = ""

            End If

        End If

        ' items stays Nothing when no Restrict ran, for example for a mail item with no sender
        ' address. That case is handled like a lookup that found nothing.
        If TypeName(items) = "Nothing" Then
            Label3.Text = ""
            Label4.Text = ""
            Label5.Text = ""
            Label6.Text = ""
            LinkLabel3.Text = ""

            mycurrentitemid = ""
            MyCurrentAccountID = ""
            Myd = ""


            'since this is a bad email - we need to hide the buttons above 
            PictureBox8.Visible = True


        Else

            If items.Count > 0 Then
                ThisAddIn.myCustomTaskPane.Visible = True
                LinkLabel3.Text = accountName
                Label3.Text = phone
                Label4.Text = mobile
                Label5.Text = street
                ' City, state and zip are joined as "city, st zip". For example, Austin, TX and
                ' 78701 display as "Austin, TX 78701".
                Label6.Text = city + ", " + st + " " + zip
                ThisAddIn.myCustomTaskPane.Visible = True
            Else
                Label3.Text = ""
                Label4.Text = ""
                Label5.Text = ""
                Label6.Text = ""
                LinkLabel3.Text = ""

                mycurrentitemid = ""
                MyCurrentAccountID = ""
                Myd = ""


                'since this is a bad email - we need to hide the buttons above 
                PictureBox8.Visible = True

            End If

            items = Nothing

        End If

        ' These per-selection references are released at the end, so the control holds no Outlook
        ' item between events.
        myitem = Nothing
        sender = Nothing
        myname = Nothing
        myFilter = Nothing
        mypost = Nothing

    End Sub

    ''' <summary>
    ''' Toggles the pane. Collapsing saves the current width and shrinks the pane to 2 pixels;
    ''' expanding restores the saved width, and the label text records which state the pane is in.
    ''' </summary>
    Private Sub ToolStripLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel1.Click
        On Error Resume Next

        If ToolStripLabel1.Text = ">" Then
            mywidth = ThisAddIn.myCustomTaskPane.Width

            ToolStripLabel1.Text = "<"
            ThisAddIn.myCustomTaskPane.Width = 2
            TextBox1.Visible = False
        Else
            ToolStripLabel1.Text = ">"
            ThisAddIn.myCustomTaskPane.Width = mywidth
            TextBox1.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Closes the registry key that Masterkey holds after the constructor switched it.
    ''' </summary>
    Private Sub MyUserControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Masterkey IsNot Nothing Then Masterkey.Close()
    End Sub

End Class
