Imports CrystalDecisions.ReportSource
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Office.Tools.Ribbon
Imports MiveDex.ThisAddIn
Imports Microsoft.Office.Interop.Outlook
Imports MadMilkman.Ini
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dlgSend
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block still runs base disposal if disposing the components throws.
        Try
            ' disposing is True only on an explicit Dispose call, not from the finalizer.
            ' InitializeComponent never assigns components, so this branch runs only if other code
            ' fills the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Form.Dispose in the base disposes the child controls in Controls and releases the
            ' window handle, so the grid and text boxes need no separate disposal here.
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgSend))
        Me.SearchDropDown = New System.Windows.Forms.ComboBox()
        Me.lstItem = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SearchString = New System.Windows.Forms.TextBox()
        Me.SelectButton = New System.Windows.Forms.Button()
        Me.SearchButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbEmailType = New System.Windows.Forms.ComboBox()
        CType(Me.lstItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SearchDropDown
        '
        Me.SearchDropDown.FormattingEnabled = True
        Me.SearchDropDown.Location = New System.Drawing.Point(355, 57)
        Me.SearchDropDown.Name = "SearchDropDown"
        Me.SearchDropDown.Size = New System.Drawing.Size(228, 21)
        Me.SearchDropDown.TabIndex = 3
        Me.SearchDropDown.Text = "Default"
        '
        'lstItem
        '
        Me.lstItem.AllowUserToAddRows = False
        Me.lstItem.AllowUserToDeleteRows = False
        Me.lstItem.AllowUserToOrderColumns = True
        Me.lstItem.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstItem.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.lstItem.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.lstItem.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.lstItem.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.Column7})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.lstItem.DefaultCellStyle = DataGridViewCellStyle2
        Me.lstItem.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.lstItem.Location = New System.Drawing.Point(12, 84)
        Me.lstItem.MultiSelect = False
        Me.lstItem.Name = "lstItem"
        Me.lstItem.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.lstItem.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.lstItem.RowHeadersVisible = False
        Me.lstItem.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.lstItem.Size = New System.Drawing.Size(729, 308)
        Me.lstItem.TabIndex = 7
        Me.lstItem.TabStop = False
        '
        'Column1
        '
        Me.Column1.FillWeight = 115.4822!
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.FillWeight = 115.4822!
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'Column3
        '
        Me.Column3.FillWeight = 115.4822!
        Me.Column3.HeaderText = "Column3"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        '
        'Column4
        '
        Me.Column4.FillWeight = 115.4822!
        Me.Column4.HeaderText = "Column4"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        '
        'Column5
        '
        Me.Column5.FillWeight = 115.4822!
        Me.Column5.HeaderText = "Column5"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        '
        'Column6
        '
        Me.Column6.FillWeight = 115.4822!
        Me.Column6.HeaderText = "Column6"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        '
        'Column7
        '
        Me.Column7.FillWeight = 7.106596!
        Me.Column7.HeaderText = "Column7"
        Me.Column7.MinimumWidth = 2
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.Visible = False
        '
        'SearchString
        '
        Me.SearchString.Location = New System.Drawing.Point(12, 58)
        Me.SearchString.Name = "SearchString"
        Me.SearchString.Size = New System.Drawing.Size(231, 20)
        Me.SearchString.TabIndex = 0
        '
        'SelectButton
        '
        Me.SelectButton.Font = New System.Drawing.Font("Segoe UI Semibold", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SelectButton.Location = New System.Drawing.Point(618, 17)
        Me.SelectButton.Name = "SelectButton"
        Me.SelectButton.Size = New System.Drawing.Size(94, 44)
        Me.SelectButton.TabIndex = 4
        Me.SelectButton.Text = "Create"
        Me.SelectButton.UseVisualStyleBackColor = True
        '
        'SearchButton
        '
        Me.SearchButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.SearchButton.Font = New System.Drawing.Font("Segoe UI Semilight", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SearchButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SearchButton.Location = New System.Drawing.Point(249, 55)
        Me.SearchButton.Name = "SearchButton"
        Me.SearchButton.Size = New System.Drawing.Size(75, 23)
        Me.SearchButton.TabIndex = 4
        Me.SearchButton.Text = "Search"
        Me.SearchButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(330, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "in"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(25, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Type"
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(74, 32)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(509, 20)
        Me.txtSubject.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(25, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Subject"
        '
        'cbEmailType
        '
        Me.cbEmailType.FormattingEnabled = True
        Me.cbEmailType.Location = New System.Drawing.Point(74, 9)
        Me.cbEmailType.Name = "cbEmailType"
        Me.cbEmailType.Size = New System.Drawing.Size(312, 21)
        Me.cbEmailType.TabIndex = 1
        Me.cbEmailType.Text = "Email (Received)"
        '
        'dlgSend
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(753, 398)
        Me.Controls.Add(Me.cbEmailType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SearchButton)
        Me.Controls.Add(Me.SelectButton)
        Me.Controls.Add(Me.SearchString)
        Me.Controls.Add(Me.lstItem)
        Me.Controls.Add(Me.SearchDropDown)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "dlgSend"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SalesOutlook Create Note"
        Me.TopMost = True
        CType(Me.lstItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' WithEvents is what lets Handles clauses attach to these controls.
    ''' </summary>
    Friend WithEvents SearchDropDown As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' The grid is read-only, single-select and full-row, and the user cannot add or delete rows,
    ''' so rows appear only when code adds them.
    ''' </summary>
    Friend WithEvents lstItem As System.Windows.Forms.DataGridView
    Friend WithEvents SearchString As System.Windows.Forms.TextBox
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    Friend WithEvents SearchButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Columns 1 to 6 have equal FillWeight, and AutoSizeColumnsMode is Fill, so each visible
    ''' column gets an equal share. For example, the 729 px grid gives each column roughly 121 px,
    ''' less borders.
    ''' </summary>
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Visible is False, so this column takes no width despite its small FillWeight of about 7, but
    ''' its cells still hold whatever each row stores there.
    ''' </summary>
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' The type and search combo boxes get only preset Text in InitializeComponent and no items.
    ''' They keep the default DropDown style, so the user can type any value.
    ''' </summary>
    Friend WithEvents cbEmailType As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Shared, so one array serves every instance of the dialog and outlives each form.
    ''' </summary>
    Private Shared ListDropDown() As String
    ''' <summary>
    ''' This two-dimensional array is never sized or filled here, so it stays Nothing until outside
    ''' code assigns it.
    ''' </summary>
    Public gForms2(,) As Object
    Public MyEntrID As String
    Public oSafeCurMail As Microsoft.Office.Interop.Outlook.MailItem

    ''' <summary>
    ''' With no CharSet given, this call binds to the ANSI export. The buffer receives
    ''' null-separated section names ending in a double null, and the return value counts the
    ''' characters copied.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileSectionNames")>
    Public Shared Function GetPrivateProfileSectionNames(ByVal lpszReturnBuffer As IntPtr,
                                                         ByVal nSize As Integer,
                                                         ByVal lpFileName As String) As Integer
    End Function
    ''' <summary>
    ''' The "A" entry points take ANSI strings. lpReturnedString must already hold nSize characters,
    ''' because the API writes into that buffer. The key goes as LPStr, so a null key (every key
    ''' name) also reaches the API under Mono.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" _
   (ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, ByVal lpDefault As String,
   ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The call returns nonzero on success. A null key deletes the whole section, and a null string
    ''' deletes just that key.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" _
   (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String,
   ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The buffer receives key=value pairs separated by nulls and ending in a double null. When the
    ''' buffer is too small, the return value is nSize minus 2.
    ''' </summary>
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" _
   (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer,
   ByVal lpName As String) As Integer
    ''' <summary>
    ''' The marshaler sizes the native buffer from the StringBuilder's capacity, so that capacity
    ''' must be at least nSize before the call.
    ''' </summary>
    Private Declare Function GetSections Lib "kernel32.dll" Alias "GetPrivateProfileSectionNamesA" _
    (ByVal lpszReturnBuffer As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Shared, so its contents are kept across every instance of this dialog, as with ListDropDown.
    ''' </summary>
    Private Shared SearchDropDowns As New ArrayList

    ''' <summary>
    ''' KeyPreview is set on the form, so Escape reaches this handler even while a child control has
    ''' focus. The handler only sets CancelLoop and never clears it.
    ''' </summary>
    Private Sub SearchAny_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' Keys.Escape is 27, and ChrW(27) is the ESC character that KeyPress reports.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Escape) Then
            ' This class only sets the flag. Code that starts a search has to reset CancelLoop
            ' first, or the search sees a cancel left over from an earlier Escape.
            CancelLoop = True
            ' This box appears on every Escape press, whether or not a search is running.
            MsgBox("Search Canceled", MsgBoxStyle.OkOnly, "SalesOutlook")
        End If
    End Sub

End Class
