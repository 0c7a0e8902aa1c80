Partial Public Class Main

    Inherits MetroFramework.Forms.MetroForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MyID = New MetroFramework.Controls.MetroLabel()
        Me.NSID = New MetroFramework.Controls.MetroLabel()
        Me.AccountID = New MetroFramework.Controls.MetroLabel()
        Me.ItemType = New MetroFramework.Controls.MetroLabel()
        Me.SubSidiary = New MetroFramework.Controls.MetroLabel()
        Me.txtSearch = New MetroFramework.Controls.MetroTextBox()
        Me.MetroPanel1 = New MetroFramework.Controls.MetroPanel()
        Me.MetroLabel6 = New MetroFramework.Controls.MetroLabel()
        Me.ApplicationID = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel5 = New MetroFramework.Controls.MetroLabel()
        Me.RoleID = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel4 = New MetroFramework.Controls.MetroLabel()
        Me.MetroLabel3 = New MetroFramework.Controls.MetroLabel()
        Me.NSPassword = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel2 = New MetroFramework.Controls.MetroLabel()
        Me.NSLogin = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.NSCompany = New MetroFramework.Controls.MetroTextBox()
        Me.Addme = New MetroFramework.Controls.MetroLink()
        Me.ItemGrid = New MetroFramework.Controls.MetroGrid()
        Me.dataGridViewTextBoxColumn22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Account = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dataGridViewTextBoxColumn24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dataGridViewTextBoxColumn25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dataGridViewTextBoxColumn26 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dataGridViewTextBoxColumn27 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dataGridViewTextBoxColumn28 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SalesOutlookNetSuiteTaskBar = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CheckNewItemsTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CheckChangedItemsTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MetroButton1 = New MetroFramework.Controls.MetroButton()
        Me.MainOffice = New MetroFramework.Controls.MetroLabel()
        Me.SynNow = New MetroFramework.Controls.MetroLink()
        Me.ProcessText = New MetroFramework.Controls.MetroLabel()
        Me.MetroButton2 = New MetroFramework.Controls.MetroButton()
        Me.MetroPanel1.SuspendLayout()
        CType(Me.ItemGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MyID
        '
        Me.MyID.AutoSize = True
        Me.MyID.Location = New System.Drawing.Point(36, 132)
        Me.MyID.Name = "MyID"
        Me.MyID.Size = New System.Drawing.Size(0, 0)
        Me.MyID.TabIndex = 0
        '
        'NSID
        '
        Me.NSID.AutoSize = True
        Me.NSID.Location = New System.Drawing.Point(600, 26)
        Me.NSID.Name = "NSID"
        Me.NSID.Size = New System.Drawing.Size(38, 19)
        Me.NSID.TabIndex = 1
        Me.NSID.Text = "NSID"
        Me.NSID.Visible = False
        '
        'AccountID
        '
        Me.AccountID.AutoSize = True
        Me.AccountID.Location = New System.Drawing.Point(540, 26)
        Me.AccountID.Name = "AccountID"
        Me.AccountID.Size = New System.Drawing.Size(68, 19)
        Me.AccountID.TabIndex = 2
        Me.AccountID.Text = "AccountID"
        Me.AccountID.Visible = False
        '
        'ItemType
        '
        Me.ItemType.AutoSize = True
        Me.ItemType.Location = New System.Drawing.Point(901, 38)
        Me.ItemType.Name = "ItemType"
        Me.ItemType.Size = New System.Drawing.Size(66, 19)
        Me.ItemType.TabIndex = 3
        Me.ItemType.Text = "Item Type"
        Me.ItemType.Visible = False
        '
        'SubSidiary
        '
        Me.SubSidiary.AutoSize = True
        Me.SubSidiary.Location = New System.Drawing.Point(450, 30)
        Me.SubSidiary.Name = "SubSidiary"
        Me.SubSidiary.Size = New System.Drawing.Size(75, 19)
        Me.SubSidiary.TabIndex = 5
        Me.SubSidiary.Text = "Item Name"
        '
        'txtSearch
        '
        '
        '
        '
        Me.txtSearch.CustomButton.Image = Nothing
        Me.txtSearch.CustomButton.Location = New System.Drawing.Point(-20, 2)
        Me.txtSearch.CustomButton.Name = ""
        Me.txtSearch.CustomButton.Size = New System.Drawing.Size(17, 17)
        Me.txtSearch.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.txtSearch.CustomButton.TabIndex = 1
        Me.txtSearch.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.txtSearch.CustomButton.UseSelectable = True
        Me.txtSearch.CustomButton.Visible = False
        Me.txtSearch.Lines = New String(-1) {}
        Me.txtSearch.Location = New System.Drawing.Point(0, 0)
        Me.txtSearch.MaxLength = 32767
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.PasswordChar = ChrW(0)
        Me.txtSearch.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.txtSearch.SelectedText = ""
        Me.txtSearch.SelectionLength = 0
        Me.txtSearch.SelectionStart = 0
        Me.txtSearch.ShortcutsEnabled = True
        Me.txtSearch.Size = New System.Drawing.Size(0, 22)
        Me.txtSearch.TabIndex = 35
        Me.txtSearch.UseSelectable = True
        Me.txtSearch.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.txtSearch.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroPanel1
        '
        Me.MetroPanel1.Controls.Add(Me.MetroLabel6)
        Me.MetroPanel1.Controls.Add(Me.ApplicationID)
        Me.MetroPanel1.Controls.Add(Me.MetroLabel5)
        Me.MetroPanel1.Controls.Add(Me.RoleID)
        Me.MetroPanel1.Controls.Add(Me.MetroLabel4)
        Me.MetroPanel1.Controls.Add(Me.MetroLabel3)
        Me.MetroPanel1.Controls.Add(Me.NSPassword)
        Me.MetroPanel1.Controls.Add(Me.MetroLabel2)
        Me.MetroPanel1.Controls.Add(Me.NSLogin)
        Me.MetroPanel1.Controls.Add(Me.MetroLabel1)
        Me.MetroPanel1.Controls.Add(Me.NSCompany)
        Me.MetroPanel1.Controls.Add(Me.txtSearch)
        Me.MetroPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.MetroPanel1.HorizontalScrollbarBarColor = True
        Me.MetroPanel1.HorizontalScrollbarHighlightOnWheel = False
        Me.MetroPanel1.HorizontalScrollbarSize = 10
        Me.MetroPanel1.Location = New System.Drawing.Point(20, 60)
        Me.MetroPanel1.MinimumSize = New System.Drawing.Size(0, 20)
        Me.MetroPanel1.Name = "MetroPanel1"
        Me.MetroPanel1.Size = New System.Drawing.Size(974, 60)
        Me.MetroPanel1.TabIndex = 24
        Me.MetroPanel1.VerticalScrollbarBarColor = True
        Me.MetroPanel1.VerticalScrollbarHighlightOnWheel = False
        Me.MetroPanel1.VerticalScrollbarSize = 10
        '
        'MetroLabel6
        '
        Me.MetroLabel6.AutoSize = True
        Me.MetroLabel6.Location = New System.Drawing.Point(166, 29)
        Me.MetroLabel6.Name = "MetroLabel6"
        Me.MetroLabel6.Size = New System.Drawing.Size(91, 19)
        Me.MetroLabel6.TabIndex = 34
        Me.MetroLabel6.Text = "Application ID"
        '
        'ApplicationID
        '
        '
        '
        '
        Me.ApplicationID.CustomButton.Image = Nothing
        Me.ApplicationID.CustomButton.Location = New System.Drawing.Point(264, 1)
        Me.ApplicationID.CustomButton.Name = ""
        Me.ApplicationID.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.ApplicationID.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.ApplicationID.CustomButton.TabIndex = 1
        Me.ApplicationID.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.ApplicationID.CustomButton.UseSelectable = True
        Me.ApplicationID.CustomButton.Visible = False
        Me.ApplicationID.Lines = New String(-1) {}
        Me.ApplicationID.Location = New System.Drawing.Point(263, 29)
        Me.ApplicationID.MaxLength = 32767
        Me.ApplicationID.Name = "ApplicationID"
        Me.ApplicationID.PasswordChar = ChrW(0)
        Me.ApplicationID.PromptText = "Application ID"
        Me.ApplicationID.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ApplicationID.SelectedText = ""
        Me.ApplicationID.SelectionLength = 0
        Me.ApplicationID.SelectionStart = 0
        Me.ApplicationID.ShortcutsEnabled = True
        Me.ApplicationID.Size = New System.Drawing.Size(286, 23)
        Me.ApplicationID.TabIndex = 33
        Me.ApplicationID.UseSelectable = True
        Me.ApplicationID.WaterMark = "Application ID"
        Me.ApplicationID.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.ApplicationID.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroLabel5
        '
        Me.MetroLabel5.AutoSize = True
        Me.MetroLabel5.Location = New System.Drawing.Point(862, 4)
        Me.MetroLabel5.Name = "MetroLabel5"
        Me.MetroLabel5.Size = New System.Drawing.Size(51, 19)
        Me.MetroLabel5.TabIndex = 32
        Me.MetroLabel5.Text = "Role ID"
        '
        'RoleID
        '
        '
        '
        '
        Me.RoleID.CustomButton.Image = Nothing
        Me.RoleID.CustomButton.Location = New System.Drawing.Point(27, 1)
        Me.RoleID.CustomButton.Name = ""
        Me.RoleID.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.RoleID.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.RoleID.CustomButton.TabIndex = 1
        Me.RoleID.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.RoleID.CustomButton.UseSelectable = True
        Me.RoleID.CustomButton.Visible = False
        Me.RoleID.Lines = New String(-1) {}
        Me.RoleID.Location = New System.Drawing.Point(920, 3)
        Me.RoleID.MaxLength = 32767
        Me.RoleID.Multiline = True
        Me.RoleID.Name = "RoleID"
        Me.RoleID.PasswordChar = ChrW(0)
        Me.RoleID.PromptText = "Role ID"
        Me.RoleID.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.RoleID.SelectedText = ""
        Me.RoleID.SelectionLength = 0
        Me.RoleID.SelectionStart = 0
        Me.RoleID.ShortcutsEnabled = True
        Me.RoleID.Size = New System.Drawing.Size(49, 23)
        Me.RoleID.TabIndex = 31
        Me.RoleID.UseSelectable = True
        Me.RoleID.WaterMark = "Role ID"
        Me.RoleID.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.RoleID.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroLabel4
        '
        Me.MetroLabel4.AutoSize = True
        Me.MetroLabel4.FontSize = MetroFramework.MetroLabelSize.Small
        Me.MetroLabel4.FontWeight = MetroFramework.MetroLabelWeight.Bold
        Me.MetroLabel4.Location = New System.Drawing.Point(3, 5)
        Me.MetroLabel4.Name = "MetroLabel4"
        Me.MetroLabel4.Size = New System.Drawing.Size(153, 15)
        Me.MetroLabel4.TabIndex = 29
        Me.MetroLabel4.Text = "Enter Netsuite Credentials"
        '
        'MetroLabel3
        '
        Me.MetroLabel3.AutoSize = True
        Me.MetroLabel3.Location = New System.Drawing.Point(555, 31)
        Me.MetroLabel3.Name = "MetroLabel3"
        Me.MetroLabel3.Size = New System.Drawing.Size(63, 19)
        Me.MetroLabel3.TabIndex = 30
        Me.MetroLabel3.Text = "Password"
        '
        'NSPassword
        '
        '
        '
        '
        Me.NSPassword.CustomButton.Image = Nothing
        Me.NSPassword.CustomButton.Location = New System.Drawing.Point(210, 1)
        Me.NSPassword.CustomButton.Name = ""
        Me.NSPassword.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.NSPassword.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.NSPassword.CustomButton.TabIndex = 1
        Me.NSPassword.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.NSPassword.CustomButton.UseSelectable = True
        Me.NSPassword.CustomButton.Visible = False
        Me.NSPassword.Lines = New String() {"MetroTextBox4"}
        Me.NSPassword.Location = New System.Drawing.Point(624, 29)
        Me.NSPassword.MaxLength = 32767
        Me.NSPassword.Name = "NSPassword"
        Me.NSPassword.PasswordChar = "*"c
        Me.NSPassword.PromptText = "Enter the NetSuite Password"
        Me.NSPassword.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.NSPassword.SelectedText = ""
        Me.NSPassword.SelectionLength = 0
        Me.NSPassword.SelectionStart = 0
        Me.NSPassword.ShortcutsEnabled = True
        Me.NSPassword.Size = New System.Drawing.Size(232, 23)
        Me.NSPassword.TabIndex = 29
        Me.NSPassword.Text = "MetroTextBox4"
        Me.NSPassword.UseSelectable = True
        Me.NSPassword.WaterMark = "Enter the NetSuite Password"
        Me.NSPassword.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.NSPassword.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroLabel2
        '
        Me.MetroLabel2.AutoSize = True
        Me.MetroLabel2.Location = New System.Drawing.Point(555, 7)
        Me.MetroLabel2.Name = "MetroLabel2"
        Me.MetroLabel2.Size = New System.Drawing.Size(41, 19)
        Me.MetroLabel2.TabIndex = 28
        Me.MetroLabel2.Text = "Login"
        '
        'NSLogin
        '
        '
        '
        '
        Me.NSLogin.CustomButton.Image = Nothing
        Me.NSLogin.CustomButton.Location = New System.Drawing.Point(212, 1)
        Me.NSLogin.CustomButton.Name = ""
        Me.NSLogin.CustomButton.Size = New System.Drawing.Size(19, 19)
        Me.NSLogin.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.NSLogin.CustomButton.TabIndex = 1
        Me.NSLogin.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.NSLogin.CustomButton.UseSelectable = True
        Me.NSLogin.CustomButton.Visible = False
        Me.NSLogin.Lines = New String(-1) {}
        Me.NSLogin.Location = New System.Drawing.Point(624, 7)
        Me.NSLogin.MaxLength = 32767
        Me.NSLogin.Multiline = True
        Me.NSLogin.Name = "NSLogin"
        Me.NSLogin.PasswordChar = ChrW(0)
        Me.NSLogin.PromptText = "NetSuite Login"
        Me.NSLogin.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.NSLogin.SelectedText = ""
        Me.NSLogin.SelectionLength = 0
        Me.NSLogin.SelectionStart = 0
        Me.NSLogin.ShortcutsEnabled = True
        Me.NSLogin.Size = New System.Drawing.Size(232, 21)
        Me.NSLogin.TabIndex = 27
        Me.NSLogin.UseSelectable = True
        Me.NSLogin.WaterMark = "NetSuite Login"
        Me.NSLogin.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.NSLogin.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroLabel1
        '
        Me.MetroLabel1.AutoSize = True
        Me.MetroLabel1.Location = New System.Drawing.Point(166, 4)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(82, 19)
        Me.MetroLabel1.TabIndex = 26
        Me.MetroLabel1.Text = "Company ID"
        '
        'NSCompany
        '
        '
        '
        '
        Me.NSCompany.CustomButton.Image = Nothing
        Me.NSCompany.CustomButton.Location = New System.Drawing.Point(264, 1)
        Me.NSCompany.CustomButton.Name = ""
        Me.NSCompany.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.NSCompany.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.NSCompany.CustomButton.TabIndex = 1
        Me.NSCompany.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.NSCompany.CustomButton.UseSelectable = True
        Me.NSCompany.CustomButton.Visible = False
        Me.NSCompany.Lines = New String(-1) {}
        Me.NSCompany.Location = New System.Drawing.Point(263, 4)
        Me.NSCompany.MaxLength = 32767
        Me.NSCompany.Name = "NSCompany"
        Me.NSCompany.PasswordChar = ChrW(0)
        Me.NSCompany.PromptText = "NetSuite Company ID"
        Me.NSCompany.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.NSCompany.SelectedText = ""
        Me.NSCompany.SelectionLength = 0
        Me.NSCompany.SelectionStart = 0
        Me.NSCompany.ShortcutsEnabled = True
        Me.NSCompany.Size = New System.Drawing.Size(286, 23)
        Me.NSCompany.TabIndex = 25
        Me.NSCompany.UseSelectable = True
        Me.NSCompany.WaterMark = "NetSuite Company ID"
        Me.NSCompany.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.NSCompany.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'Addme
        '
        Me.Addme.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Addme.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Addme.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.Addme.Image = CType(resources.GetObject("Addme.Image"), System.Drawing.Image)
        Me.Addme.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Addme.Location = New System.Drawing.Point(725, 35)
        Me.Addme.Name = "Addme"
        Me.Addme.Size = New System.Drawing.Size(141, 23)
        Me.Addme.TabIndex = 26
        Me.Addme.Text = "Import Menu"
        Me.Addme.UseSelectable = True
        '
        'ItemGrid
        '
        Me.ItemGrid.AllowUserToAddRows = False
        Me.ItemGrid.AllowUserToDeleteRows = False
        Me.ItemGrid.AllowUserToOrderColumns = True
        Me.ItemGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightGray
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ItemGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ItemGrid.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ItemGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ItemGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.ItemGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(247, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ItemGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.ItemGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ItemGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dataGridViewTextBoxColumn22, Me.Account, Me.dataGridViewTextBoxColumn24, Me.dataGridViewTextBoxColumn25, Me.dataGridViewTextBoxColumn26, Me.dataGridViewTextBoxColumn27, Me.dataGridViewTextBoxColumn28})
        Me.ItemGrid.Cursor = System.Windows.Forms.Cursors.Hand
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(247, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ItemGrid.DefaultCellStyle = DataGridViewCellStyle3
        Me.ItemGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ItemGrid.EnableHeadersVisualStyles = False
        Me.ItemGrid.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ItemGrid.GridColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ItemGrid.Location = New System.Drawing.Point(20, 120)
        Me.ItemGrid.MultiSelect = False
        Me.ItemGrid.Name = "ItemGrid"
        Me.ItemGrid.ReadOnly = True
        Me.ItemGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(174, Byte), Integer), CType(CType(219, Byte), Integer))
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.LightSteelBlue
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer), CType(CType(17, Byte), Integer))
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ItemGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.ItemGrid.RowHeadersVisible = False
        Me.ItemGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.White
        Me.ItemGrid.RowsDefaultCellStyle = DataGridViewCellStyle5
        Me.ItemGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White
        Me.ItemGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Transparent
        Me.ItemGrid.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ItemGrid.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.ItemGrid.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ItemGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ItemGrid.ShowEditingIcon = False
        Me.ItemGrid.Size = New System.Drawing.Size(974, 409)
        Me.ItemGrid.TabIndex = 25
        '
        'dataGridViewTextBoxColumn22
        '
        Me.dataGridViewTextBoxColumn22.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewTextBoxColumn22.DefaultCellStyle = DataGridViewCellStyle6
        Me.dataGridViewTextBoxColumn22.HeaderText = "Contact Name"
        Me.dataGridViewTextBoxColumn22.Name = "dataGridViewTextBoxColumn22"
        Me.dataGridViewTextBoxColumn22.ReadOnly = True
        Me.dataGridViewTextBoxColumn22.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'Account
        '
        Me.Account.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Account.DefaultCellStyle = DataGridViewCellStyle7
        Me.Account.HeaderText = "Company"
        Me.Account.Name = "Account"
        Me.Account.ReadOnly = True
        '
        'dataGridViewTextBoxColumn24
        '
        Me.dataGridViewTextBoxColumn24.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewTextBoxColumn24.DefaultCellStyle = DataGridViewCellStyle8
        Me.dataGridViewTextBoxColumn24.HeaderText = "City"
        Me.dataGridViewTextBoxColumn24.Name = "dataGridViewTextBoxColumn24"
        Me.dataGridViewTextBoxColumn24.ReadOnly = True
        '
        'dataGridViewTextBoxColumn25
        '
        Me.dataGridViewTextBoxColumn25.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewTextBoxColumn25.DefaultCellStyle = DataGridViewCellStyle9
        Me.dataGridViewTextBoxColumn25.HeaderText = "State"
        Me.dataGridViewTextBoxColumn25.Name = "dataGridViewTextBoxColumn25"
        Me.dataGridViewTextBoxColumn25.ReadOnly = True
        '
        'dataGridViewTextBoxColumn26
        '
        Me.dataGridViewTextBoxColumn26.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewTextBoxColumn26.DefaultCellStyle = DataGridViewCellStyle10
        Me.dataGridViewTextBoxColumn26.HeaderText = "Phone"
        Me.dataGridViewTextBoxColumn26.Name = "dataGridViewTextBoxColumn26"
        Me.dataGridViewTextBoxColumn26.ReadOnly = True
        '
        'dataGridViewTextBoxColumn27
        '
        Me.dataGridViewTextBoxColumn27.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewTextBoxColumn27.DefaultCellStyle = DataGridViewCellStyle11
        Me.dataGridViewTextBoxColumn27.HeaderText = "Mobile"
        Me.dataGridViewTextBoxColumn27.Name = "dataGridViewTextBoxColumn27"
        Me.dataGridViewTextBoxColumn27.ReadOnly = True
        '
        'dataGridViewTextBoxColumn28
        '
        Me.dataGridViewTextBoxColumn28.HeaderText = "EntryID"
        Me.dataGridViewTextBoxColumn28.Name = "dataGridViewTextBoxColumn28"
        Me.dataGridViewTextBoxColumn28.ReadOnly = True
        Me.dataGridViewTextBoxColumn28.Visible = False
        '
        'SalesOutlookNetSuiteTaskBar
        '
        Me.SalesOutlookNetSuiteTaskBar.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.SalesOutlookNetSuiteTaskBar.BalloonTipText = "SalesOutlook Netsuite Integration"
        Me.SalesOutlookNetSuiteTaskBar.BalloonTipTitle = "SalesOutlook"
        Me.SalesOutlookNetSuiteTaskBar.Icon = CType(resources.GetObject("SalesOutlookNetSuiteTaskBar.Icon"), System.Drawing.Icon)
        Me.SalesOutlookNetSuiteTaskBar.Text = "SalesOutlook NetSuite Integration"
        Me.SalesOutlookNetSuiteTaskBar.Visible = True
        '
        'CheckNewItemsTimer
        '
        Me.CheckNewItemsTimer.Enabled = True
        Me.CheckNewItemsTimer.Interval = 100000
        '
        'CheckChangedItemsTimer
        '
        Me.CheckChangedItemsTimer.Enabled = True
        Me.CheckChangedItemsTimer.Interval = 1100000
        '
        'MetroButton1
        '
        Me.MetroButton1.Location = New System.Drawing.Point(885, 30)
        Me.MetroButton1.Name = "MetroButton1"
        Me.MetroButton1.Size = New System.Drawing.Size(48, 23)
        Me.MetroButton1.TabIndex = 27
        Me.MetroButton1.Text = "Save"
        Me.MetroButton1.UseSelectable = True
        '
        'MainOffice
        '
        Me.MainOffice.AutoSize = True
        Me.MainOffice.Location = New System.Drawing.Point(418, 30)
        Me.MainOffice.Name = "MainOffice"
        Me.MainOffice.Size = New System.Drawing.Size(0, 0)
        Me.MainOffice.TabIndex = 28
        '
        'SynNow
        '
        Me.SynNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SynNow.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.SynNow.Image = CType(resources.GetObject("SynNow.Image"), System.Drawing.Image)
        Me.SynNow.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SynNow.Location = New System.Drawing.Point(725, 7)
        Me.SynNow.Name = "SynNow"
        Me.SynNow.Size = New System.Drawing.Size(121, 23)
        Me.SynNow.TabIndex = 29
        Me.SynNow.Text = "Sync Now"
        Me.SynNow.UseSelectable = True
        '
        'ProcessText
        '
        Me.ProcessText.AutoSize = True
        Me.ProcessText.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProcessText.FontSize = MetroFramework.MetroLabelSize.Small
        Me.ProcessText.Location = New System.Drawing.Point(20, 514)
        Me.ProcessText.Name = "ProcessText"
        Me.ProcessText.Size = New System.Drawing.Size(46, 15)
        Me.ProcessText.TabIndex = 30
        Me.ProcessText.Text = "Ready..."
        '
        'MetroButton2
        '
        Me.MetroButton2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.MetroButton2.Location = New System.Drawing.Point(939, 30)
        Me.MetroButton2.Name = "MetroButton2"
        Me.MetroButton2.Size = New System.Drawing.Size(48, 23)
        Me.MetroButton2.TabIndex = 31
        Me.MetroButton2.Text = "Close"
        Me.MetroButton2.UseSelectable = True
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.MetroButton2
        Me.ClientSize = New System.Drawing.Size(1014, 549)
        Me.Controls.Add(Me.MetroButton2)
        Me.Controls.Add(Me.ProcessText)
        Me.Controls.Add(Me.SynNow)
        Me.Controls.Add(Me.MainOffice)
        Me.Controls.Add(Me.MetroButton1)
        Me.Controls.Add(Me.ItemGrid)
        Me.Controls.Add(Me.MetroPanel1)
        Me.Controls.Add(Me.Addme)
        Me.Controls.Add(Me.SubSidiary)
        Me.Controls.Add(Me.ItemType)
        Me.Controls.Add(Me.AccountID)
        Me.Controls.Add(Me.NSID)
        Me.Controls.Add(Me.MyID)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
        Me.Text = "SalesOutlook / NetSuite Integration"
        Me.MetroPanel1.ResumeLayout(False)
        Me.MetroPanel1.PerformLayout()
        CType(Me.ItemGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
