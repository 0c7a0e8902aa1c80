' Sets up the main form. The constructor splits the command line into myParam. The Load handler
' then attaches to Outlook, reads folder and NetSuite settings from the current user's registry,
' fills the settings fields and acts on myParam. An Account request goes to SearchExistingAccount,
' while an Opportunity request links the matching Outlook item to a newly created NetSuite
' opportunity. Both methods run under On Error Resume Next, so a failing step is skipped and later
' steps use whatever values were already set.
Imports MetroFramework.Drawing
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Data
Imports System.Timers
Imports System.Object
Imports NSClient
Imports Microsoft.Office.Interop

Partial Public Class Main
    Inherits MetroFramework.Forms.MetroForm

    Private WithEvents txtSearch As MetroFramework.Controls.MetroTextBox
    Private WithEvents ItemGrid As MetroFramework.Controls.MetroGrid
    Private WithEvents dataGridViewTextBoxColumn22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents Account As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents dataGridViewTextBoxColumn24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents dataGridViewTextBoxColumn25 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents dataGridViewTextBoxColumn26 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents dataGridViewTextBoxColumn27 As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents dataGridViewTextBoxColumn28 As System.Windows.Forms.DataGridViewTextBoxColumn

    ''' <summary>
    ''' Clears the user and NetSuite fields to empty, builds the controls and keeps the split
    ''' command line in myParam for Main_Load.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        WhoAmI = ""
        MyNSCompany = ""
        MyNSLogin = ""
        MyNSPassword = ""
        MyNSOffice = ""
        NSRoleID = ""
        On Error Resume Next
        InitializeComponent()
        ' Command returns the raw command line, so "Account;A1;B2;C3" gives the item type, the
        ' NetSuite ID, then the account ID and subsidiary.
        myParam = Split(Command, ";")
    End Sub
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        ItemType.Text = ""
        NSID.Text = ""
        AccountID.Text = ""
        SubSidiary.Text = ""

        ' If no Outlook instance is running, the GetObject error is skipped, Olapp stays Nothing
        ' and a new instance is started.
        Olapp = GetObject(, "Outlook.Application")
        If TypeName(Olapp) = "Nothing" Then
            Olapp = New Outlook.Application
        End If
        ' CreateSubKey opens or creates the key, and Convert.ToString turns a missing value into
        ' an empty string.
        Masterkey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")


        folderID = Convert.ToString(Masterkey.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(Masterkey.GetValue("SalesOutlookStoreID"))
        ' Hostfolder holds the Opportunities subfolder searched below; with empty or stale IDs
        ' this call fails and is skipped.
        Hostfolder = Olapp.Session.GetFolderFromID(folderID, StoreID)

        WhoAmI = Convert.ToString(Masterkey.GetValue("UserName"))

        ' Masterkey is reused for a second key that holds the NetSuite settings.
        Masterkey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\SalesOutlook\NetSuite")
        MyNSCompany = Convert.ToString(Masterkey.GetValue("NetSuiteCompanyID", ""))
        MyNSLogin = Convert.ToString(Masterkey.GetValue("NetSuiteUserName", ""))
        ' The stored password passes through NSEntity.Decrypt before it is shown in NSPassword.
        Dim Password As String = NSClient.NSEntity.Decrypt(Masterkey.GetValue("NetSuitePassword", ""))
        MyNSPassword = Password
        MyNSOffice = Convert.ToString(Masterkey.GetValue("NetSuite Subsidiary", ""))
        NSRoleID = Convert.ToString(Masterkey.GetValue("NetSuiteRole", ""))
        Dim APPID As String = Convert.ToString(Masterkey.GetValue("NSAPPID", ""))
        ApplicationID.Text = APPID
        RoleID.Text = NSRoleID
        NSCompany.Text = MyNSCompany
        NSLogin.Text = MyNSLogin
        NSPassword.Text = MyNSPassword
        MainOffice.Text = MyNSOffice

        ' MySettings runs only when a subsidiary has been saved.
        If MyNSOffice <> "" Then
            MySettings()

        End If

        ' UBound greater than zero means at least two parameters; a start with no parameters
        ' leaves the form minimized and out of the taskbar.
        If UBound(myParam) > 0 Then
            Me.Text = myParam(0)
            ItemType.Text = myParam(0)
            NSID.Text = myParam(1)
            Select Case myParam(0)
                Case "Account"
                    AccountID.Text = myParam(2)
                    SubSidiary.Text = myParam(3)

                    SearchExistingAccount(myParam(3))

                Case "Opportunity"
                    MyItem = Nothing
                    MyItem = Hostfolder.Folders("Opportunities").Items.Find("[OppID] = " & "'" & myParam(2) & "'")
                    Dim CanLink As Boolean = False
                    ' Linking needs both the found item and its NSOppID user property; otherwise
                    ' nothing is created.
                    CanLink = (MyItem IsNot Nothing AndAlso MyItem.UserProperties.Find("NSOppID") IsNot Nothing)
                    If CanLink Then
                        Dim NSOppID As String = ""
                        ' The returned ID is written to the item and saved, then the record page
                        ' opens in the default browser.
                        NSOppID = NSClient.NSEntity.AddOpportunityNS(myParam(1), "", "", 0.1, 0, Now())
                        MyItem.UserProperties("NSOppID").Value() = NSOppID
                        MyItem.Save()
                        Dim URL As String = "https://" & NSCompany.Text & ".app.netsuite.com/app/accounting/transactions/opprtnty.nl?id=" & NSOppID & "&e=T"
                        Process.Start(URL)
                    End If
            End Select
        Else
            Me.ShowInTaskbar = False
            Me.WindowState = FormWindowState.Minimized
        End If

        ' The grid colours are set on every load, and Hide then keeps the form out of view on
        ' every path.
        Me.ItemGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
        Me.ItemGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSteelBlue
        Me.ItemGrid.RowTemplate.DefaultCellStyle.BackColor = Color.White
        Me.ItemGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.Black
        Me.ItemGrid.ColumnHeadersDefaultCellStyle.SelectionBackColor = Color.LightSteelBlue
        Me.Hide()

    End Sub
    Private Sub ItemGrid_CellContentDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ItemGrid.CellContentDoubleClick

    End Sub
End Class
