Imports System.IO
Imports System.Data.OleDb
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports System.Text
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes the base form release its window handle even if disposing the
        ' component container throws.
        Try
            ' Managed components are disposed only on an explicit Dispose call (disposing True),
            ' and not when the call comes from the finalizer, as the standard dispose pattern
            ' requires.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.StartDate = New System.Windows.Forms.DateTimePicker()
        Me.EndDate = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ProcessAccounts = New System.Windows.Forms.CheckBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.RunTimer = New System.Windows.Forms.CheckBox()
        Me.RunDays = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TimerTime = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbItems = New System.Windows.Forms.CheckBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(173, 176)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Process"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(254, 176)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 25)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Exit"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 337)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(540, 16)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 2
        Me.ProgressBar1.Visible = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 319)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(540, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Ready..."
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(388, 12)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(143, 23)
        Me.Button3.TabIndex = 4
        Me.Button3.Text = "Process to SQL Server"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'StartDate
        '
        Me.StartDate.Location = New System.Drawing.Point(155, 61)
        Me.StartDate.Name = "StartDate"
        Me.StartDate.Size = New System.Drawing.Size(230, 23)
        Me.StartDate.TabIndex = 5
        '
        'EndDate
        '
        Me.EndDate.Location = New System.Drawing.Point(155, 90)
        Me.EndDate.Name = "EndDate"
        Me.EndDate.Size = New System.Drawing.Size(230, 23)
        Me.EndDate.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(107, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Start"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(107, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(27, 15)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "End"
        '
        'ProcessAccounts
        '
        Me.ProcessAccounts.AutoSize = True
        Me.ProcessAccounts.Location = New System.Drawing.Point(155, 151)
        Me.ProcessAccounts.Name = "ProcessAccounts"
        Me.ProcessAccounts.Size = New System.Drawing.Size(119, 19)
        Me.ProcessAccounts.TabIndex = 9
        Me.ProcessAccounts.Text = "Process Accounts"
        Me.ProcessAccounts.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 100000
        '
        'RunTimer
        '
        Me.RunTimer.AutoSize = True
        Me.RunTimer.Location = New System.Drawing.Point(134, 280)
        Me.RunTimer.Name = "RunTimer"
        Me.RunTimer.Size = New System.Drawing.Size(81, 19)
        Me.RunTimer.TabIndex = 10
        Me.RunTimer.Text = "Run Timer"
        Me.RunTimer.UseVisualStyleBackColor = True
        '
        'RunDays
        '
        Me.RunDays.Location = New System.Drawing.Point(247, 275)
        Me.RunDays.Name = "RunDays"
        Me.RunDays.Size = New System.Drawing.Size(29, 23)
        Me.RunDays.TabIndex = 11
        Me.RunDays.Text = "3"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(282, 278)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 15)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Days"
        '
        'TimerTime
        '
        Me.TimerTime.Location = New System.Drawing.Point(331, 275)
        Me.TimerTime.Name = "TimerTime"
        Me.TimerTime.Size = New System.Drawing.Size(100, 23)
        Me.TimerTime.TabIndex = 13
        Me.TimerTime.Text = "1000000"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(331, 257)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(108, 15)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Milliseconds to run"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(119, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(264, 15)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Select Start and End Date to Process Transactions"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(128, 133)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(315, 15)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Check Process Accounts to Copy all QuickBooks Accounts"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(107, 242)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(406, 15)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Check Run Timer to Automatically scan for New Accounts and Transactions"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(235, 257)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(50, 15)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Go Back"
        '
        'cbItems
        '
        Me.cbItems.AutoSize = True
        Me.cbItems.Location = New System.Drawing.Point(280, 151)
        Me.cbItems.Name = "cbItems"
        Me.cbItems.Size = New System.Drawing.Size(98, 19)
        Me.cbItems.TabIndex = 19
        Me.cbItems.Text = "Process Items"
        Me.cbItems.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(204, 205)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(94, 25)
        Me.Button4.TabIndex = 24
        Me.Button4.Text = "Settings"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(540, 353)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.cbItems)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TimerTime)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.RunDays)
        Me.Controls.Add(Me.RunTimer)
        Me.Controls.Add(Me.ProcessAccounts)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.EndDate)
        Me.Controls.Add(Me.StartDate)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Opportunities as:"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind these controls to their click handlers, and
    ''' InitializeComponent assigns each one.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents StartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents EndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProcessAccounts As System.Windows.Forms.CheckBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents RunTimer As System.Windows.Forms.CheckBox
    Friend WithEvents RunDays As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TimerTime As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cbItems As System.Windows.Forms.CheckBox
    Friend WithEvents Button4 As System.Windows.Forms.Button

    Private lastrun As DateTime
    ''' <summary>
    ''' Settings live under the user's roaming application data folder.
    ''' </summary>
    Private SpecialFolderPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"

    ''' <summary>
    ''' Being Shared, it can be called without a form instance; it reads through the Win32 profile
    ''' API declared below.
    ''' </summary>
    Public Shared Function ReadINI(ByVal File As String, ByVal Section As String, ByVal Key As String) As String
        ' The size includes the terminating null, so values longer than 499 characters come back
        ' cut short.
        Dim RetVal As New StringBuilder(500)
        ' A missing file, section or key gives the empty default.
        GetPrivateProfileString(Section, Key, "", RetVal, RetVal.Capacity, File)
        ' The marshaler copies back the text only up to the terminating null, so the result holds
        ' just the value.
        Return RetVal.ToString
    End Function
    ''' <summary>
    ''' Values written here go to the same file that ReadINI reads, so the next click of Button1
    ''' picks them up.
    ''' </summary>
    Public Shared Sub WriteINI(ByVal File As String, ByVal Section As String, ByVal Key As String, ByVal Value As String)
        WritePrivateProfileString(Section, Key, Value, File)
    End Sub
    ''' <summary>
    ''' With no Ansi or Unicode keyword, Declare marshals strings as ANSI and binds to the ANSI form
    ''' of the export; WritePrivateProfileString below does the same.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Boolean

    ''' <summary>
    ''' Field initializers run in declaration order, so SpecialFolderPath must stay declared above
    ''' this line or the settings path loses its folder.
    ''' </summary>
    Dim QBSettings As String = SpecialFolderPath & "QBSettings.ini"
    ''' <summary>
    ''' These are the values used when the INI file is absent: every Sync flag starts True and
    ''' OppType starts as "SalesOrder".
    ''' </summary>
    Dim SyncSalesOrder As Boolean = True
    Dim SyncInvoice As Boolean = True
    Dim SyncEstimate As Boolean = True
    Dim SyncSalesReceipt As Boolean = True
    Dim OppType As String = "SalesOrder"
    Dim RemoveAddr1 As Boolean = True
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Unattended run: at least two arguments are required, and only the first two are passed
        ' to runme. End then stops the process, so the form is never shown and the INI settings
        ' below are never read.
        If My.Application.CommandLineArgs.Count > 1 Then
            ' Hide and Close run before the form is ever shown, and End then stops the process
            ' outright.
            Me.Hide()
            ' All rest goes here you refering to the running of the program.... no need to call the form.
            runme(My.Application.CommandLineArgs(0), My.Application.CommandLineArgs(1))
            Me.Close()
            End


        End If
        ' Without the INI file, the field defaults above stay in force.
        If File.Exists(QBSettings) Then
            ' Each INI value is converted from text to Boolean, so these keys must hold text such
            ' as "True" or "False".
            SyncSalesOrder = ReadINI(QBSettings, "SyncItems", "SalesOrder")

            ' A missing key makes ReadINI return an empty string, and converting that to Boolean
            ' throws an InvalidCastException. Once the file exists, every one of these keys must
            ' therefore be present.
            SyncInvoice = ReadINI(QBSettings, "SyncItems", "Invoice")

            SyncEstimate = ReadINI(QBSettings, "SyncItems", "Estimate")
            SyncSalesReceipt = ReadINI(QBSettings, "SyncItems", "SalesReceipt")
            ' OppType is a plain string, so an absent key leaves it empty rather than at its
            ' "SalesOrder" default.
            OppType = ReadINI(QBSettings, "CreateOpp", "Type")


        End If

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Settings are reread on every click, so changes written to the INI take effect without a
        ' restart; RemoveAddr1 is loaded only here.
        If File.Exists(QBSettings) Then
            SyncSalesOrder = ReadINI(QBSettings, "SyncItems", "SalesOrder")

            SyncInvoice = ReadINI(QBSettings, "SyncItems", "Invoice")

            SyncEstimate = ReadINI(QBSettings, "SyncItems", "Estimate")
            SyncSalesReceipt = ReadINI(QBSettings, "SyncItems", "SalesReceipt")
            OppType = ReadINI(QBSettings, "CreateOpp", "Type")
            ' This value is converted the same way; until the first click, RemoveAddr1 keeps its
            ' True default.
            RemoveAddr1 = ReadINI(QBSettings, "AddressLine1", "Remove")


        End If
        ' Runs with whatever the fields now hold. If the INI file has since been deleted, the
        ' values from the previous click or from the constructor remain.
        GetAccountsSQL()


    End Sub

    ''' <summary>
    ''' Because CancelButton is Button2, pressing Esc also takes this path. Application.Exit closes
    ''' all forms once the notice has been acknowledged.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        MessageBox.Show("Exit Application", "SalesOutlook", MessageBoxButtons.OK, MessageBoxIcon.Information)
        System.Windows.Forms.Application.Exit()
    End Sub
    
    ''' <summary>
    ''' Button3 is created hidden in the designer, so this handler runs only if something makes the
    ''' button visible.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        MessageBox.Show("Process All QuickBooks Transactions to SQL Server" & Chr(13) & "Clearing Old Transactions First", "SalesOutlook", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ' Passes the fixed strings "5" and "Invoice", the same two-string shape that the
        ' constructor takes from the command line.
        runme("5", "Invoice")


    End Sub
End Class
