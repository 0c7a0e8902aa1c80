' Moves the active Outlook explorer to sales-related folders and starts features of a separate COM
' component from a toolbar user control. Each folder handler reads a folder ID and a store ID from
' a per-user registry key and resolves a base folder through the Outlook session. It then either
' passes the matching public BigButtonFolder override to ReturnFolderFromPath or picks a fixed
' folder relative to that base. The other handlers create a late-bound object by ProgID and call
' one method on it. The six override fields are the only state the handlers share, and they must
' be set before a click for it to use them.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents Work As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Opp As System.Windows.Forms.PictureBox
    Friend WithEvents Inquiry As System.Windows.Forms.PictureBox
    Friend WithEvents Appt As System.Windows.Forms.PictureBox
    Friend WithEvents Task As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Per-button folder path overrides: 1 is used by Accounts, 2 by Contact, 3 by Opportunity, 4
    ''' by Leads, 5 by Activities and 6 by Service. A field that was never set counts as empty,
    ''' because VB compares Nothing equal to "", so its handler falls back to the default folder.
    ''' </summary>
    Public BigButtonFolder1 As String
    Public BigButtonFolder2 As String
    Public BigButtonFolder3 As String
    Public BigButtonFolder4 As String
    Public BigButtonFolder5 As String
    Public BigButtonFolder6 As String


    Private Sub Accounts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Every failing step is skipped silently. For example, if the registry values are absent,
        ' Convert.ToString turns the Nothing from GetValue into an empty string, GetFolderFromID
        ' then raises, folder stays Nothing, and the explorer keeps its current folder with no
        ' message.
        On Error Resume Next
        ' CreateSubKey opens the key writable and creates it when missing, so the key exists even
        ' on a first run. It is closed right after the two reads.
        Dim RegistryKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profile As String = Convert.ToString(RegistryKey.GetValue("AccountProfileFolderID"))
        Dim store As String = Convert.ToString(RegistryKey.GetValue("SalesOutlookStoreID"))
        RegistryKey.Close()
        ' The base folder is resolved before the override check. Under On Error Resume Next, a
        ' failed lookup here does not stop the override branch from running.
        Dim folder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(profile, store)
        If (BigButtonFolder1 <> "") Then
            olapp.ActiveExplorer().CurrentFolder = ReturnFolderFromPath((BigButtonFolder1))
        Else
            ' Accounts shows the base folder itself, while the other folder handlers go down into
            ' a child or across to a sibling of it.
            olapp.ActiveExplorer().CurrentFolder = folder
        End If
        folder = Nothing
        RegistryKey = Nothing
    End Sub

    Private Sub Contact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim RegistryKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profile As String = Convert.ToString(RegistryKey.GetValue("AccountProfileFolderID"))
        Dim store As String = Convert.ToString(RegistryKey.GetValue("SalesOutlookStoreID"))
        RegistryKey.Close()
        Dim folder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(profile, store)
        If (BigButtonFolder2 <> "") Then
            olapp.ActiveExplorer().CurrentFolder = ReturnFolderFromPath((BigButtonFolder2))
        Else
            ' The child folder is chosen by display name. If no child has that name, Item raises
            ' and the handler ends without moving the explorer.
            olapp.ActiveExplorer().CurrentFolder = folder.Folders.Item("Account Contacts")
        End If
        folder = Nothing
        RegistryKey = Nothing
    End Sub


    Private Sub Opportunity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim RegistryKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profile As String = Convert.ToString(RegistryKey.GetValue("AccountProfileFolderID"))
        Dim store As String = Convert.ToString(RegistryKey.GetValue("SalesOutlookStoreID"))
        RegistryKey.Close()
        Dim folder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(profile, store)
        If (BigButtonFolder3 <> "") Then
            olapp.ActiveExplorer().CurrentFolder = ReturnFolderFromPath((BigButtonFolder3))
        Else
            olapp.ActiveExplorer().CurrentFolder = folder.Folders.Item("Opportunities")
        End If
        folder = Nothing
        RegistryKey = Nothing
    End Sub

    Private Sub Activities_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim RegistryKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profile As String = Convert.ToString(RegistryKey.GetValue("AccountProfileFolderID"))
        Dim store As String = Convert.ToString(RegistryKey.GetValue("SalesOutlookStoreID"))
        RegistryKey.Close()

        Dim folder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(profile, store)
        ' Activities reads BigButtonFolder5 rather than 4, and its default is the Notes child of
        ' the base folder.
        If (BigButtonFolder5 <> "") Then
            olapp.ActiveExplorer().CurrentFolder = ReturnFolderFromPath((BigButtonFolder5))
        Else
            olapp.ActiveExplorer().CurrentFolder = folder.Folders.Item("Notes")
        End If
        folder = Nothing
        RegistryKey = Nothing
    End Sub

    Private Sub Service_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim RegistryKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profile As String = Convert.ToString(RegistryKey.GetValue("AccountProfileFolderID"))
        Dim store As String = Convert.ToString(RegistryKey.GetValue("SalesOutlookStoreID"))
        RegistryKey.Close()
        Dim folder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(profile, store)
        If (BigButtonFolder6 <> "") Then
            olapp.ActiveExplorer().CurrentFolder = ReturnFolderFromPath((BigButtonFolder6))
        Else
            ' The same fallback pattern applies, using the Customer Service child folder.
            olapp.ActiveExplorer().CurrentFolder = folder.Folders.Item("Customer Service")
        End If
        folder = Nothing
        RegistryKey = Nothing
    End Sub

    Private Sub Leads_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim RegistryKey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim profile As String = Convert.ToString(RegistryKey.GetValue("AccountProfileFolderID"))
        Dim store As String = Convert.ToString(RegistryKey.GetValue("SalesOutlookStoreID"))
        RegistryKey.Close()
        Dim folder As Outlook.Folder = Globals.ThisAddIn.Application.Session.GetFolderFromID(profile, store)
        If (BigButtonFolder4 <> "") Then
            olapp.ActiveExplorer().CurrentFolder = ReturnFolderFromPath((BigButtonFolder4))
        Else
            ' Leads is resolved as a sibling of the base folder: the code goes up through Parent
            ' and then down to the child named Leads.
            olapp.ActiveExplorer().CurrentFolder = folder.Parent.Folders("Leads")
        End If
        folder = Nothing
        RegistryKey = Nothing
    End Sub

    Private Sub Reports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim app As Object
        ' The object is late-bound through its ProgID, so a new instance is created on each click
        ' and ShowReports is looked up at run time. A missing registration is swallowed by the
        ' error handler above.
        app = CreateObject("SalesOutlook.Connect")
        app.ShowReports()
    End Sub

    Private Sub Cache_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike Reports, this handler has no error handler, so a failed CreateObject or
        ' UpdateCache call raises out of the click.
        Dim app As Object
        app = CreateObject("SalesOutlook.Connect")
        app.UpdateCache()
    End Sub

    Private Sub Access_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This handler creates a fresh late-bound instance and calls AccessReports. Errors are not
        ' caught here.
        Dim app As Object
        app = CreateObject("SalesOutlook.Connect")
        app.AccessReports()
    End Sub

    Private Sub Search_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This handler likewise creates a new instance per click and calls MySearchPanelScreen.
        ' Any failure raises out of the handler.
        Dim app As Object
        app = CreateObject("SalesOutlook.Connect")
        app.MySearchPanelScreen()
    End Sub
End Class
