Imports Microsoft.Win32

Public Class JalviLinUpdate

    Public Sub New()
        InitializeComponent()
        On Error Resume Next
        NotifyIcon1.BalloonTipText = "JalviLin Update. Click Here to Update."
        NotifyIcon1.Text = "JalviLin Update is Available. Click to Open."
        NotifyIcon1.ShowBalloonTip(5000)
        CreateContextMenu()


    End Sub
    Private Sub NotifyIcon1_BalloonTipClicked(sender As Object, e As EventArgs) Handles NotifyIcon1.BalloonTipClicked
        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Me.TopMost = True
    End Sub

    Public Sub CreateContextMenu()
        Dim contextMenu1 As System.Windows.Forms.ContextMenu = New System.Windows.Forms.ContextMenu()
        Dim menuItem1 As System.Windows.Forms.MenuItem = New System.Windows.Forms.MenuItem("Exit")
        contextMenu1.MenuItems.Add(menuItem1)
        NotifyIcon1.ContextMenu = contextMenu1
        AddHandler menuItem1.Click, AddressOf Me.menuItem_Click
    End Sub

    Private Sub menuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    Private Sub Yes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Yes.Click
        On Error Resume Next
        Dim keys As RegistryKey
        keys = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")

        Dim uFolderPath = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\"


        Label1.Text = "Downloading Update...."
        Me.Refresh()
        Kill(uFolderPath & "SOUpdate.msi")
        Err.Clear()
        My.Computer.Network.DownloadFile("https://www.updates.example/80update/files/SOUpdate.msi", uFolderPath & "SOUpdate.msi")
        Dim downloaded As Boolean = (Err.Number = 0)
        Label1.Text = "Preparing to Install...."
        Me.Refresh()

        If downloaded AndAlso System.IO.File.Exists(uFolderPath & "SOUpdate.msi") Then
            Me.Hide()

            Process.Start(uFolderPath & "SOUpdate.msi")
        End If

        Me.Hide()


    End Sub

    Private Sub No_Click(ByVal sender As Object, ByVal e As EventArgs) Handles No.Click
        Me.Hide()
        Me.Close()
    End Sub

    Private Sub JalviLinUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim keys As RegistryKey
        keys = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        Dim installedVersion As String = Convert.ToString(keys.GetValue("SalesOutlook Version"))

        CurrentVersion.Text = installedVersion

        Dim uFolderPath = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"

        Dim VersionVariable As String
        If System.IO.File.Exists(uFolderPath & "SalesOutlookVersion.txt") Then
            Dim objReader As New System.IO.StreamReader(uFolderPath & "SalesOutlookVersion.txt")
            VersionVariable = objReader.ReadLine()
            NewVersion.Text = VersionVariable
            objReader.Close()
            objReader = Nothing
        End If
    End Sub

    Private Sub DoNotSHowUpdate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DoNotSHowUpdate.CheckedChanged

        Dim keys As RegistryKey
        keys = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        If DoNotSHowUpdate.Checked = True Then
            keys.SetValue("CheckForUpdates", "0")


        Else
            keys.SetValue("CheckForUpdates", "1")

        End If
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook").SetValue("CheckForUpdates", If(DoNotSHowUpdate.Checked, "0", "1"))
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick

        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Me.TopMost = True
    End Sub

    Private Sub NotifyIcon1_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Me.TopMost = True
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As System.Object, e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Me.TopMost = True
    End Sub

    Private Sub NotifyIcon1_Click(sender As System.Object, e As System.EventArgs) Handles NotifyIcon1.Click
        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Me.TopMost = True
    End Sub
End Class
