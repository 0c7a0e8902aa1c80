Partial Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SalesOutlookFolderSettings))
        Me.SelectFolder = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AccountProfiles = New System.Windows.Forms.TextBox()
        Me.SystemFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.UserName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Alignment = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.DesktopSearch = New System.Windows.Forms.CheckBox()
        Me.SaveIncomingEmail = New System.Windows.Forms.CheckBox()
        Me.SentEmails = New System.Windows.Forms.CheckBox()
        Me.InternalEmail = New System.Windows.Forms.CheckBox()
        Me.MapButton = New System.Windows.Forms.Button()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CopyContacts = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Publish = New System.Windows.Forms.Button()
        Me.BigButton = New System.Windows.Forms.Button()
        Me.UserInfo = New System.Windows.Forms.Button()
        Me.Settings = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.BigButtonPanel = New System.Windows.Forms.Panel()
        Me.SetDates = New System.Windows.Forms.Button()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.BigButtonName1 = New System.Windows.Forms.TextBox()
        Me.BigButtonFolder6 = New System.Windows.Forms.TextBox()
        Me.BigButtonName2 = New System.Windows.Forms.TextBox()
        Me.BigButtonFolder1 = New System.Windows.Forms.TextBox()
        Me.BigButtonName3 = New System.Windows.Forms.TextBox()
        Me.BigButtonFolder2 = New System.Windows.Forms.TextBox()
        Me.BigButtonName4 = New System.Windows.Forms.TextBox()
        Me.BigButtonFolder3 = New System.Windows.Forms.TextBox()
        Me.BigButtonName5 = New System.Windows.Forms.TextBox()
        Me.BigButtonFolder4 = New System.Windows.Forms.TextBox()
        Me.BigButtonName6 = New System.Windows.Forms.TextBox()
        Me.BigButtonFolder5 = New System.Windows.Forms.TextBox()
        Me.TextBox21 = New System.Windows.Forms.TextBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.TextBox22 = New System.Windows.Forms.TextBox()
        Me.TextBox25 = New System.Windows.Forms.TextBox()
        Me.TextBox26 = New System.Windows.Forms.TextBox()
        Me.TextBox27 = New System.Windows.Forms.TextBox()
        Me.TextBox28 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextBox19 = New System.Windows.Forms.TextBox()
        Me.TextBox17 = New System.Windows.Forms.TextBox()
        Me.TextBox15 = New System.Windows.Forms.TextBox()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.TextBox23 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.PopOut = New System.Windows.Forms.CheckBox()
        Me.UserInfoPanel = New System.Windows.Forms.Panel()
        Me.FIleAll = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.NetSuiteSetup = New System.Windows.Forms.Button()
        Me.DateTimePicker2 = New System.Windows.Forms.DateTimePicker()
        Me.ProcessNotes = New System.Windows.Forms.Button()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.CCPassword = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TextBox32 = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TextBox20 = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TextBox24 = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TextBox29 = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TextBox30 = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.DefaultContactsName = New System.Windows.Forms.TextBox()
        Me.DefaultContacts = New System.Windows.Forms.Button()
        Me.InboxName = New System.Windows.Forms.TextBox()
        Me.DefaultInbox = New System.Windows.Forms.Button()
        Me.LoadCRM = New System.Windows.Forms.CheckBox()
        Me.NetSuite = New System.Windows.Forms.Button()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.OneDrivePath = New System.Windows.Forms.TextBox()
        Me.DisableWorkFlow = New System.Windows.Forms.CheckBox()
        Me.PlannerTask = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.BigButtonPanel.SuspendLayout()
        Me.UserInfoPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'SelectFolder
        '
        Me.SelectFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectFolder.ForeColor = System.Drawing.SystemColors.Desktop
        Me.SelectFolder.Location = New System.Drawing.Point(207, 25)
        Me.SelectFolder.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.SelectFolder.Name = "SelectFolder"
        Me.SelectFolder.Size = New System.Drawing.Size(48, 20)
        Me.SelectFolder.TabIndex = 0
        Me.SelectFolder.Text = "Select"
        Me.SelectFolder.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label1.Location = New System.Drawing.Point(118, 31)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 14)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Account Profiles"
        '
        'AccountProfiles
        '
        Me.AccountProfiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AccountProfiles.Location = New System.Drawing.Point(260, 27)
        Me.AccountProfiles.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.AccountProfiles.Name = "AccountProfiles"
        Me.AccountProfiles.ReadOnly = True
        Me.AccountProfiles.Size = New System.Drawing.Size(401, 20)
        Me.AccountProfiles.TabIndex = 2
        '
        'SystemFolder
        '
        Me.SystemFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SystemFolder.Location = New System.Drawing.Point(260, 48)
        Me.SystemFolder.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.SystemFolder.Name = "SystemFolder"
        Me.SystemFolder.ReadOnly = True
        Me.SystemFolder.Size = New System.Drawing.Size(401, 20)
        Me.SystemFolder.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label2.Location = New System.Drawing.Point(118, 49)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "System Folder"
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Button2.Location = New System.Drawing.Point(207, 45)
        Me.Button2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(48, 20)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Select"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'UserName
        '
        Me.UserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserName.Location = New System.Drawing.Point(260, 68)
        Me.UserName.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.UserName.Name = "UserName"
        Me.UserName.Size = New System.Drawing.Size(401, 20)
        Me.UserName.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label3.Location = New System.Drawing.Point(118, 71)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 12)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "User Name"
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Button3.Location = New System.Drawing.Point(207, 66)
        Me.Button3.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(48, 21)
        Me.Button3.TabIndex = 6
        Me.Button3.Text = "Select"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Alignment
        '
        Me.Alignment.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Alignment.Location = New System.Drawing.Point(516, 90)
        Me.Alignment.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Alignment.Name = "Alignment"
        Me.Alignment.Size = New System.Drawing.Size(120, 20)
        Me.Alignment.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label4.Location = New System.Drawing.Point(434, 93)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "User Alignment"
        '
        'Button5
        '
        Me.Button5.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Button5.Location = New System.Drawing.Point(242, 4)
        Me.Button5.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(58, 25)
        Me.Button5.TabIndex = 13
        Me.Button5.Text = "Close"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'DesktopSearch
        '
        Me.DesktopSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DesktopSearch.ForeColor = System.Drawing.SystemColors.Desktop
        Me.DesktopSearch.Location = New System.Drawing.Point(309, 200)
        Me.DesktopSearch.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DesktopSearch.Name = "DesktopSearch"
        Me.DesktopSearch.Size = New System.Drawing.Size(292, 21)
        Me.DesktopSearch.TabIndex = 14
        Me.DesktopSearch.Text = "Enable Windows Search for SalesOutlook"
        Me.DesktopSearch.UseVisualStyleBackColor = True
        '
        'SaveIncomingEmail
        '
        Me.SaveIncomingEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SaveIncomingEmail.ForeColor = System.Drawing.SystemColors.Desktop
        Me.SaveIncomingEmail.Location = New System.Drawing.Point(120, 181)
        Me.SaveIncomingEmail.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.SaveIncomingEmail.Name = "SaveIncomingEmail"
        Me.SaveIncomingEmail.Size = New System.Drawing.Size(183, 17)
        Me.SaveIncomingEmail.TabIndex = 15
        Me.SaveIncomingEmail.Text = "Automatically file inbound emails"
        Me.SaveIncomingEmail.UseVisualStyleBackColor = True
        '
        'SentEmails
        '
        Me.SentEmails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SentEmails.ForeColor = System.Drawing.SystemColors.Desktop
        Me.SentEmails.Location = New System.Drawing.Point(120, 195)
        Me.SentEmails.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.SentEmails.Name = "SentEmails"
        Me.SentEmails.Size = New System.Drawing.Size(167, 18)
        Me.SentEmails.TabIndex = 16
        Me.SentEmails.Text = "Automatically file sent emails"
        Me.SentEmails.UseVisualStyleBackColor = True
        '
        'InternalEmail
        '
        Me.InternalEmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InternalEmail.ForeColor = System.Drawing.SystemColors.Desktop
        Me.InternalEmail.Location = New System.Drawing.Point(120, 211)
        Me.InternalEmail.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.InternalEmail.Name = "InternalEmail"
        Me.InternalEmail.Size = New System.Drawing.Size(167, 21)
        Me.InternalEmail.TabIndex = 17
        Me.InternalEmail.Text = "Autofile Internal Addresses"
        Me.InternalEmail.UseVisualStyleBackColor = True
        '
        'MapButton
        '
        Me.MapButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapButton.ForeColor = System.Drawing.SystemColors.Desktop
        Me.MapButton.Location = New System.Drawing.Point(190, 4)
        Me.MapButton.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.MapButton.Name = "MapButton"
        Me.MapButton.Size = New System.Drawing.Size(53, 25)
        Me.MapButton.TabIndex = 18
        Me.MapButton.Text = "Save"
        Me.MapButton.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.CheckBox2.Location = New System.Drawing.Point(120, 148)
        Me.CheckBox2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(145, 15)
        Me.CheckBox2.TabIndex = 21
        Me.CheckBox2.Text = "Syncronize all Contacts"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox3.ForeColor = System.Drawing.SystemColors.Desktop
        Me.CheckBox3.Location = New System.Drawing.Point(120, 129)
        Me.CheckBox3.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(364, 21)
        Me.CheckBox3.TabIndex = 20
        Me.CheckBox3.Text = "Synchronize Account Contacts to Personal Contacts"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CopyContacts
        '
        Me.CopyContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CopyContacts.ForeColor = System.Drawing.SystemColors.Desktop
        Me.CopyContacts.Location = New System.Drawing.Point(277, 148)
        Me.CopyContacts.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CopyContacts.Name = "CopyContacts"
        Me.CopyContacts.Size = New System.Drawing.Size(114, 23)
        Me.CopyContacts.TabIndex = 23
        Me.CopyContacts.Text = "Copy Contacts"
        Me.CopyContacts.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label5.Location = New System.Drawing.Point(120, 112)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(145, 16)
        Me.Label5.TabIndex = 24
        Me.Label5.Text = "Contact Synch"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label6.Location = New System.Drawing.Point(118, 166)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(98, 14)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "File Emails"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label7.Location = New System.Drawing.Point(117, 0)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(206, 24)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "SalesOutlook Settings"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label8.Location = New System.Drawing.Point(307, 184)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(137, 18)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Windows Search"
        '
        'CheckBox1
        '
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.CheckBox1.Location = New System.Drawing.Point(120, 228)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(225, 21)
        Me.CheckBox1.TabIndex = 28
        Me.CheckBox1.Text = "Autofile to Newest Opportunity"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Publish)
        Me.Panel1.Controls.Add(Me.BigButton)
        Me.Panel1.Controls.Add(Me.UserInfo)
        Me.Panel1.Controls.Add(Me.Settings)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(80, 287)
        Me.Panel1.TabIndex = 29
        '
        'Publish
        '
        Me.Publish.FlatAppearance.BorderSize = 0
        Me.Publish.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Publish.Location = New System.Drawing.Point(0, 226)
        Me.Publish.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Publish.Name = "Publish"
        Me.Publish.Size = New System.Drawing.Size(80, 56)
        Me.Publish.TabIndex = 4
        Me.Publish.Text = "Publish Forms"
        Me.Publish.UseVisualStyleBackColor = True
        '
        'BigButton
        '
        Me.BigButton.FlatAppearance.BorderSize = 0
        Me.BigButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButton.Location = New System.Drawing.Point(0, 170)
        Me.BigButton.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButton.Name = "BigButton"
        Me.BigButton.Size = New System.Drawing.Size(80, 57)
        Me.BigButton.TabIndex = 3
        Me.BigButton.Text = "Big Button"
        Me.BigButton.UseVisualStyleBackColor = True
        '
        'UserInfo
        '
        Me.UserInfo.FlatAppearance.BorderSize = 0
        Me.UserInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserInfo.Location = New System.Drawing.Point(0, 116)
        Me.UserInfo.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.UserInfo.Name = "UserInfo"
        Me.UserInfo.Size = New System.Drawing.Size(80, 57)
        Me.UserInfo.TabIndex = 2
        Me.UserInfo.Text = "User Info"
        Me.UserInfo.UseVisualStyleBackColor = True
        '
        'Settings
        '
        Me.Settings.FlatAppearance.BorderSize = 0
        Me.Settings.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Settings.Location = New System.Drawing.Point(0, 64)
        Me.Settings.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Settings.Name = "Settings"
        Me.Settings.Size = New System.Drawing.Size(80, 57)
        Me.Settings.TabIndex = 1
        Me.Settings.Text = "Settings"
        Me.Settings.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(80, 65)
        Me.Panel3.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Button4)
        Me.Panel2.Controls.Add(Me.MapButton)
        Me.Panel2.Controls.Add(Me.Button5)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(80, 253)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(616, 34)
        Me.Panel2.TabIndex = 30
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(376, 11)
        Me.Label13.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(229, 18)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "SalesOutlook Ver 11.20240101"
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Location = New System.Drawing.Point(418, 5)
        Me.Button4.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(52, 21)
        Me.Button4.TabIndex = 34
        Me.Button4.Text = "Key"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'BigButtonPanel
        '
        Me.BigButtonPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BigButtonPanel.Controls.Add(Me.SetDates)
        Me.BigButtonPanel.Controls.Add(Me.Label40)
        Me.BigButtonPanel.Controls.Add(Me.Label39)
        Me.BigButtonPanel.Controls.Add(Me.Label38)
        Me.BigButtonPanel.Controls.Add(Me.Label37)
        Me.BigButtonPanel.Controls.Add(Me.Label36)
        Me.BigButtonPanel.Controls.Add(Me.Label35)
        Me.BigButtonPanel.Controls.Add(Me.Label14)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonName1)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonFolder6)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonName2)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonFolder1)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonName3)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonFolder2)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonName4)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonFolder3)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonName5)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonFolder4)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonName6)
        Me.BigButtonPanel.Controls.Add(Me.BigButtonFolder5)
        Me.BigButtonPanel.Controls.Add(Me.TextBox21)
        Me.BigButtonPanel.Controls.Add(Me.TextBox12)
        Me.BigButtonPanel.Controls.Add(Me.TextBox14)
        Me.BigButtonPanel.Controls.Add(Me.TextBox22)
        Me.BigButtonPanel.Controls.Add(Me.TextBox25)
        Me.BigButtonPanel.Controls.Add(Me.TextBox26)
        Me.BigButtonPanel.Controls.Add(Me.TextBox27)
        Me.BigButtonPanel.Controls.Add(Me.TextBox28)
        Me.BigButtonPanel.Controls.Add(Me.Label12)
        Me.BigButtonPanel.Controls.Add(Me.TextBox19)
        Me.BigButtonPanel.Controls.Add(Me.TextBox17)
        Me.BigButtonPanel.Controls.Add(Me.TextBox15)
        Me.BigButtonPanel.Controls.Add(Me.TextBox13)
        Me.BigButtonPanel.Controls.Add(Me.TextBox23)
        Me.BigButtonPanel.Controls.Add(Me.Label11)
        Me.BigButtonPanel.Controls.Add(Me.PopOut)
        Me.BigButtonPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonPanel.Location = New System.Drawing.Point(101, 20)
        Me.BigButtonPanel.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonPanel.Name = "BigButtonPanel"
        Me.BigButtonPanel.Size = New System.Drawing.Size(584, 229)
        Me.BigButtonPanel.TabIndex = 32
        Me.BigButtonPanel.Visible = False
        '
        'SetDates
        '
        Me.SetDates.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SetDates.ForeColor = System.Drawing.SystemColors.Desktop
        Me.SetDates.Location = New System.Drawing.Point(245, 201)
        Me.SetDates.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.SetDates.Name = "SetDates"
        Me.SetDates.Size = New System.Drawing.Size(114, 23)
        Me.SetDates.TabIndex = 118
        Me.SetDates.Text = "Set Dates Utility"
        Me.SetDates.UseVisualStyleBackColor = True
        '
        'Label40
        '
        Me.Label40.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label40.Location = New System.Drawing.Point(38, 66)
        Me.Label40.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(93, 17)
        Me.Label40.TabIndex = 105
        Me.Label40.Text = "Button 2"
        '
        'Label39
        '
        Me.Label39.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label39.Location = New System.Drawing.Point(38, 153)
        Me.Label39.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(93, 17)
        Me.Label39.TabIndex = 104
        Me.Label39.Text = "Button 6"
        '
        'Label38
        '
        Me.Label38.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label38.Location = New System.Drawing.Point(38, 130)
        Me.Label38.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(93, 17)
        Me.Label38.TabIndex = 103
        Me.Label38.Text = "Button 5"
        '
        'Label37
        '
        Me.Label37.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label37.Location = New System.Drawing.Point(38, 108)
        Me.Label37.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(93, 17)
        Me.Label37.TabIndex = 102
        Me.Label37.Text = "Button 4"
        '
        'Label36
        '
        Me.Label36.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label36.Location = New System.Drawing.Point(38, 88)
        Me.Label36.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(93, 17)
        Me.Label36.TabIndex = 101
        Me.Label36.Text = "Button 3"
        '
        'Label35
        '
        Me.Label35.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label35.Location = New System.Drawing.Point(38, 47)
        Me.Label35.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(93, 17)
        Me.Label35.TabIndex = 100
        Me.Label35.Text = "Button 1"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label14.Location = New System.Drawing.Point(17, 11)
        Me.Label14.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(134, 18)
        Me.Label14.TabIndex = 99
        Me.Label14.Text = "Big Button Setup"
        '
        'BigButtonName1
        '
        Me.BigButtonName1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonName1.Location = New System.Drawing.Point(135, 46)
        Me.BigButtonName1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonName1.Name = "BigButtonName1"
        Me.BigButtonName1.Size = New System.Drawing.Size(144, 20)
        Me.BigButtonName1.TabIndex = 95
        '
        'BigButtonFolder6
        '
        Me.BigButtonFolder6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonFolder6.Location = New System.Drawing.Point(280, 150)
        Me.BigButtonFolder6.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonFolder6.Name = "BigButtonFolder6"
        Me.BigButtonFolder6.Size = New System.Drawing.Size(253, 20)
        Me.BigButtonFolder6.TabIndex = 92
        '
        'BigButtonName2
        '
        Me.BigButtonName2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonName2.Location = New System.Drawing.Point(135, 66)
        Me.BigButtonName2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonName2.Name = "BigButtonName2"
        Me.BigButtonName2.Size = New System.Drawing.Size(144, 20)
        Me.BigButtonName2.TabIndex = 93
        '
        'BigButtonFolder1
        '
        Me.BigButtonFolder1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonFolder1.Location = New System.Drawing.Point(280, 46)
        Me.BigButtonFolder1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonFolder1.Name = "BigButtonFolder1"
        Me.BigButtonFolder1.Size = New System.Drawing.Size(253, 20)
        Me.BigButtonFolder1.TabIndex = 90
        '
        'BigButtonName3
        '
        Me.BigButtonName3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonName3.Location = New System.Drawing.Point(135, 87)
        Me.BigButtonName3.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonName3.Name = "BigButtonName3"
        Me.BigButtonName3.Size = New System.Drawing.Size(144, 20)
        Me.BigButtonName3.TabIndex = 91
        '
        'BigButtonFolder2
        '
        Me.BigButtonFolder2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonFolder2.Location = New System.Drawing.Point(280, 66)
        Me.BigButtonFolder2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonFolder2.Name = "BigButtonFolder2"
        Me.BigButtonFolder2.Size = New System.Drawing.Size(253, 20)
        Me.BigButtonFolder2.TabIndex = 88
        '
        'BigButtonName4
        '
        Me.BigButtonName4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonName4.Location = New System.Drawing.Point(135, 108)
        Me.BigButtonName4.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonName4.Name = "BigButtonName4"
        Me.BigButtonName4.Size = New System.Drawing.Size(144, 20)
        Me.BigButtonName4.TabIndex = 89
        '
        'BigButtonFolder3
        '
        Me.BigButtonFolder3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonFolder3.Location = New System.Drawing.Point(280, 87)
        Me.BigButtonFolder3.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonFolder3.Name = "BigButtonFolder3"
        Me.BigButtonFolder3.Size = New System.Drawing.Size(253, 20)
        Me.BigButtonFolder3.TabIndex = 86
        '
        'BigButtonName5
        '
        Me.BigButtonName5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonName5.Location = New System.Drawing.Point(135, 129)
        Me.BigButtonName5.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonName5.Name = "BigButtonName5"
        Me.BigButtonName5.Size = New System.Drawing.Size(144, 20)
        Me.BigButtonName5.TabIndex = 87
        '
        'BigButtonFolder4
        '
        Me.BigButtonFolder4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonFolder4.Location = New System.Drawing.Point(280, 108)
        Me.BigButtonFolder4.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonFolder4.Name = "BigButtonFolder4"
        Me.BigButtonFolder4.Size = New System.Drawing.Size(253, 20)
        Me.BigButtonFolder4.TabIndex = 96
        '
        'BigButtonName6
        '
        Me.BigButtonName6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonName6.Location = New System.Drawing.Point(135, 151)
        Me.BigButtonName6.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonName6.Name = "BigButtonName6"
        Me.BigButtonName6.Size = New System.Drawing.Size(144, 20)
        Me.BigButtonName6.TabIndex = 97
        '
        'BigButtonFolder5
        '
        Me.BigButtonFolder5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BigButtonFolder5.Location = New System.Drawing.Point(280, 129)
        Me.BigButtonFolder5.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.BigButtonFolder5.Name = "BigButtonFolder5"
        Me.BigButtonFolder5.Size = New System.Drawing.Size(253, 20)
        Me.BigButtonFolder5.TabIndex = 94
        '
        'TextBox21
        '
        Me.TextBox21.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox21.Location = New System.Drawing.Point(-444, 44)
        Me.TextBox21.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.Size = New System.Drawing.Size(144, 24)
        Me.TextBox21.TabIndex = 82
        '
        'TextBox12
        '
        Me.TextBox12.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox12.Location = New System.Drawing.Point(-444, 65)
        Me.TextBox12.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(144, 24)
        Me.TextBox12.TabIndex = 80
        '
        'TextBox14
        '
        Me.TextBox14.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox14.Location = New System.Drawing.Point(-444, 86)
        Me.TextBox14.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(144, 24)
        Me.TextBox14.TabIndex = 78
        '
        'TextBox22
        '
        Me.TextBox22.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox22.Location = New System.Drawing.Point(-444, 105)
        Me.TextBox22.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Size = New System.Drawing.Size(144, 24)
        Me.TextBox22.TabIndex = 76
        '
        'TextBox25
        '
        Me.TextBox25.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox25.Location = New System.Drawing.Point(-444, 129)
        Me.TextBox25.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.Size = New System.Drawing.Size(144, 24)
        Me.TextBox25.TabIndex = 74
        '
        'TextBox26
        '
        Me.TextBox26.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox26.Location = New System.Drawing.Point(-224, 40)
        Me.TextBox26.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Size = New System.Drawing.Size(224, 24)
        Me.TextBox26.TabIndex = 83
        '
        'TextBox27
        '
        Me.TextBox27.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox27.Location = New System.Drawing.Point(-444, 148)
        Me.TextBox27.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Size = New System.Drawing.Size(144, 24)
        Me.TextBox27.TabIndex = 84
        '
        'TextBox28
        '
        Me.TextBox28.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox28.Location = New System.Drawing.Point(-446, 40)
        Me.TextBox28.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.Size = New System.Drawing.Size(224, 24)
        Me.TextBox28.TabIndex = 81
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label12.Location = New System.Drawing.Point(-444, 168)
        Me.Label12.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(152, 18)
        Me.Label12.TabIndex = 85
        Me.Label12.Text = "Big Button Settings"
        '
        'TextBox19
        '
        Me.TextBox19.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox19.Location = New System.Drawing.Point(-486, 38)
        Me.TextBox19.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Size = New System.Drawing.Size(144, 24)
        Me.TextBox19.TabIndex = 67
        '
        'TextBox17
        '
        Me.TextBox17.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox17.Location = New System.Drawing.Point(-486, 58)
        Me.TextBox17.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Size = New System.Drawing.Size(144, 24)
        Me.TextBox17.TabIndex = 65
        '
        'TextBox15
        '
        Me.TextBox15.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox15.Location = New System.Drawing.Point(-486, 79)
        Me.TextBox15.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Size = New System.Drawing.Size(144, 24)
        Me.TextBox15.TabIndex = 63
        '
        'TextBox13
        '
        Me.TextBox13.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox13.Location = New System.Drawing.Point(-486, 99)
        Me.TextBox13.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(144, 24)
        Me.TextBox13.TabIndex = 61
        '
        'TextBox23
        '
        Me.TextBox23.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox23.Location = New System.Drawing.Point(-486, 118)
        Me.TextBox23.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Size = New System.Drawing.Size(144, 24)
        Me.TextBox23.TabIndex = 71
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label11.Location = New System.Drawing.Point(-486, 139)
        Me.Label11.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(152, 18)
        Me.Label11.TabIndex = 72
        Me.Label11.Text = "Big Button Settings"
        '
        'PopOut
        '
        Me.PopOut.AutoSize = True
        Me.PopOut.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PopOut.Location = New System.Drawing.Point(19, 189)
        Me.PopOut.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.PopOut.Name = "PopOut"
        Me.PopOut.Size = New System.Drawing.Size(138, 17)
        Me.PopOut.TabIndex = 119
        Me.PopOut.Text = "Pop Out to New Screen"
        Me.PopOut.UseVisualStyleBackColor = True
        '
        'UserInfoPanel
        '
        Me.UserInfoPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UserInfoPanel.Controls.Add(Me.PlannerTask)
        Me.UserInfoPanel.Controls.Add(Me.FIleAll)
        Me.UserInfoPanel.Controls.Add(Me.Button1)
        Me.UserInfoPanel.Controls.Add(Me.NetSuiteSetup)
        Me.UserInfoPanel.Controls.Add(Me.DateTimePicker2)
        Me.UserInfoPanel.Controls.Add(Me.ProcessNotes)
        Me.UserInfoPanel.Controls.Add(Me.CheckBox6)
        Me.UserInfoPanel.Controls.Add(Me.Label41)
        Me.UserInfoPanel.Controls.Add(Me.Label34)
        Me.UserInfoPanel.Controls.Add(Me.Label33)
        Me.UserInfoPanel.Controls.Add(Me.Label32)
        Me.UserInfoPanel.Controls.Add(Me.Label31)
        Me.UserInfoPanel.Controls.Add(Me.CheckBox5)
        Me.UserInfoPanel.Controls.Add(Me.DateTimePicker1)
        Me.UserInfoPanel.Controls.Add(Me.Label29)
        Me.UserInfoPanel.Controls.Add(Me.CCPassword)
        Me.UserInfoPanel.Controls.Add(Me.Label30)
        Me.UserInfoPanel.Controls.Add(Me.TextBox32)
        Me.UserInfoPanel.Controls.Add(Me.Label24)
        Me.UserInfoPanel.Controls.Add(Me.TextBox11)
        Me.UserInfoPanel.Controls.Add(Me.Label25)
        Me.UserInfoPanel.Controls.Add(Me.TextBox20)
        Me.UserInfoPanel.Controls.Add(Me.Label26)
        Me.UserInfoPanel.Controls.Add(Me.TextBox24)
        Me.UserInfoPanel.Controls.Add(Me.Label27)
        Me.UserInfoPanel.Controls.Add(Me.TextBox29)
        Me.UserInfoPanel.Controls.Add(Me.Label28)
        Me.UserInfoPanel.Controls.Add(Me.TextBox30)
        Me.UserInfoPanel.Controls.Add(Me.Label22)
        Me.UserInfoPanel.Controls.Add(Me.TextBox9)
        Me.UserInfoPanel.Controls.Add(Me.Label23)
        Me.UserInfoPanel.Controls.Add(Me.TextBox10)
        Me.UserInfoPanel.Controls.Add(Me.Label18)
        Me.UserInfoPanel.Controls.Add(Me.TextBox5)
        Me.UserInfoPanel.Controls.Add(Me.Label19)
        Me.UserInfoPanel.Controls.Add(Me.TextBox6)
        Me.UserInfoPanel.Controls.Add(Me.Label20)
        Me.UserInfoPanel.Controls.Add(Me.TextBox7)
        Me.UserInfoPanel.Controls.Add(Me.Label21)
        Me.UserInfoPanel.Controls.Add(Me.TextBox8)
        Me.UserInfoPanel.Controls.Add(Me.Label17)
        Me.UserInfoPanel.Controls.Add(Me.TextBox4)
        Me.UserInfoPanel.Controls.Add(Me.Label16)
        Me.UserInfoPanel.Controls.Add(Me.TextBox3)
        Me.UserInfoPanel.Controls.Add(Me.Label15)
        Me.UserInfoPanel.Controls.Add(Me.TextBox2)
        Me.UserInfoPanel.Controls.Add(Me.Label9)
        Me.UserInfoPanel.Controls.Add(Me.TextBox1)
        Me.UserInfoPanel.Controls.Add(Me.Label10)
        Me.UserInfoPanel.Controls.Add(Me.CheckBox4)
        Me.UserInfoPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserInfoPanel.Location = New System.Drawing.Point(100, 25)
        Me.UserInfoPanel.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.UserInfoPanel.Name = "UserInfoPanel"
        Me.UserInfoPanel.Size = New System.Drawing.Size(583, 222)
        Me.UserInfoPanel.TabIndex = 33
        Me.UserInfoPanel.Visible = False
        '
        'FIleAll
        '
        Me.FIleAll.AutoSize = True
        Me.FIleAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FIleAll.Location = New System.Drawing.Point(306, 3)
        Me.FIleAll.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.FIleAll.Name = "FIleAll"
        Me.FIleAll.Size = New System.Drawing.Size(147, 17)
        Me.FIleAll.TabIndex = 89
        Me.FIleAll.Text = "File Email to all Recipients"
        Me.FIleAll.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(241, 154)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(103, 23)
        Me.Button1.TabIndex = 88
        Me.Button1.Text = "Reset Categories"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'NetSuiteSetup
        '
        Me.NetSuiteSetup.Image = CType(resources.GetObject("NetSuiteSetup.Image"), System.Drawing.Image)
        Me.NetSuiteSetup.Location = New System.Drawing.Point(463, 113)
        Me.NetSuiteSetup.Name = "NetSuiteSetup"
        Me.NetSuiteSetup.Size = New System.Drawing.Size(73, 57)
        Me.NetSuiteSetup.TabIndex = 87
        Me.NetSuiteSetup.UseVisualStyleBackColor = True
        '
        'DateTimePicker2
        '
        Me.DateTimePicker2.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimePicker2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimePicker2.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker2.Location = New System.Drawing.Point(93, 199)
        Me.DateTimePicker2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DateTimePicker2.Name = "DateTimePicker2"
        Me.DateTimePicker2.Size = New System.Drawing.Size(80, 20)
        Me.DateTimePicker2.TabIndex = 78
        Me.DateTimePicker2.Value = New Date(2024, 12, 13, 6, 14, 0, 0)
        '
        'ProcessNotes
        '
        Me.ProcessNotes.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ProcessNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProcessNotes.ForeColor = System.Drawing.SystemColors.Desktop
        Me.ProcessNotes.Location = New System.Drawing.Point(463, 18)
        Me.ProcessNotes.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.ProcessNotes.Name = "ProcessNotes"
        Me.ProcessNotes.Size = New System.Drawing.Size(73, 81)
        Me.ProcessNotes.TabIndex = 86
        Me.ProcessNotes.Text = "Process Notes to One Drive"
        Me.ProcessNotes.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox6.Location = New System.Drawing.Point(398, 194)
        Me.CheckBox6.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(115, 17)
        Me.CheckBox6.TabIndex = 84
        Me.CheckBox6.Text = "Check for Updates"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'Label41
        '
        Me.Label41.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label41.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label41.Location = New System.Drawing.Point(402, 178)
        Me.Label41.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(157, 18)
        Me.Label41.TabIndex = 85
        Me.Label41.Text = "SalesOutlook Updates"
        '
        'Label34
        '
        Me.Label34.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label34.Location = New System.Drawing.Point(10, 2)
        Me.Label34.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(118, 17)
        Me.Label34.TabIndex = 83
        Me.Label34.Text = "User Information"
        '
        'Label33
        '
        Me.Label33.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label33.Location = New System.Drawing.Point(9, 204)
        Me.Label33.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(87, 13)
        Me.Label33.TabIndex = 82
        Me.Label33.Text = "Sent Items Date"
        '
        'Label32
        '
        Me.Label32.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label32.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label32.Location = New System.Drawing.Point(9, 188)
        Me.Label32.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(73, 13)
        Me.Label32.TabIndex = 81
        Me.Label32.Text = "Inbox Date"
        '
        'Label31
        '
        Me.Label31.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label31.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label31.Location = New System.Drawing.Point(246, 180)
        Me.Label31.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(104, 13)
        Me.Label31.TabIndex = 80
        Me.Label31.Text = "Notes Archiving"
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox5.Location = New System.Drawing.Point(242, 194)
        Me.CheckBox5.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(152, 17)
        Me.CheckBox5.TabIndex = 79
        Me.CheckBox5.Text = "Automatic Notes Archiving"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.CalendarFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimePicker1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker1.Location = New System.Drawing.Point(93, 183)
        Me.DateTimePicker1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(80, 20)
        Me.DateTimePicker1.TabIndex = 77
        Me.DateTimePicker1.Value = New Date(2024, 12, 13, 6, 14, 0, 0)
        '
        'Label29
        '
        Me.Label29.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label29.Location = New System.Drawing.Point(238, 136)
        Me.Label29.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(66, 16)
        Me.Label29.TabIndex = 74
        Me.Label29.Text = "Password"
        '
        'CCPassword
        '
        Me.CCPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CCPassword.Location = New System.Drawing.Point(306, 134)
        Me.CCPassword.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CCPassword.Name = "CCPassword"
        Me.CCPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.CCPassword.Size = New System.Drawing.Size(148, 20)
        Me.CCPassword.TabIndex = 75
        '
        'Label30
        '
        Me.Label30.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label30.Location = New System.Drawing.Point(238, 118)
        Me.Label30.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(64, 13)
        Me.Label30.TabIndex = 72
        Me.Label30.Text = "User Name"
        '
        'TextBox32
        '
        Me.TextBox32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox32.Location = New System.Drawing.Point(306, 117)
        Me.TextBox32.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.Size = New System.Drawing.Size(148, 20)
        Me.TextBox32.TabIndex = 73
        '
        'Label24
        '
        Me.Label24.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label24.Location = New System.Drawing.Point(238, 79)
        Me.Label24.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(58, 13)
        Me.Label24.TabIndex = 70
        Me.Label24.Text = "Closing"
        '
        'TextBox11
        '
        Me.TextBox11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox11.Location = New System.Drawing.Point(306, 78)
        Me.TextBox11.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(148, 20)
        Me.TextBox11.TabIndex = 71
        '
        'Label25
        '
        Me.Label25.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label25.Location = New System.Drawing.Point(238, 64)
        Me.Label25.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(58, 13)
        Me.Label25.TabIndex = 68
        Me.Label25.Text = "Salutation"
        '
        'TextBox20
        '
        Me.TextBox20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox20.Location = New System.Drawing.Point(306, 62)
        Me.TextBox20.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Size = New System.Drawing.Size(148, 20)
        Me.TextBox20.TabIndex = 69
        '
        'Label26
        '
        Me.Label26.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label26.Location = New System.Drawing.Point(238, 47)
        Me.Label26.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(58, 13)
        Me.Label26.TabIndex = 66
        Me.Label26.Text = "Email2"
        '
        'TextBox24
        '
        Me.TextBox24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox24.Location = New System.Drawing.Point(306, 48)
        Me.TextBox24.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Size = New System.Drawing.Size(148, 20)
        Me.TextBox24.TabIndex = 67
        '
        'Label27
        '
        Me.Label27.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label27.Location = New System.Drawing.Point(238, 31)
        Me.Label27.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(58, 13)
        Me.Label27.TabIndex = 64
        Me.Label27.Text = "Email1"
        '
        'TextBox29
        '
        Me.TextBox29.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox29.Location = New System.Drawing.Point(306, 33)
        Me.TextBox29.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.Size = New System.Drawing.Size(148, 20)
        Me.TextBox29.TabIndex = 65
        '
        'Label28
        '
        Me.Label28.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label28.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label28.Location = New System.Drawing.Point(238, 17)
        Me.Label28.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(58, 13)
        Me.Label28.TabIndex = 62
        Me.Label28.Text = "Fax"
        '
        'TextBox30
        '
        Me.TextBox30.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox30.Location = New System.Drawing.Point(306, 18)
        Me.TextBox30.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.Size = New System.Drawing.Size(148, 20)
        Me.TextBox30.TabIndex = 63
        '
        'Label22
        '
        Me.Label22.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label22.Location = New System.Drawing.Point(14, 151)
        Me.Label22.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(62, 13)
        Me.Label22.TabIndex = 60
        Me.Label22.Text = "Mobile"
        '
        'TextBox9
        '
        Me.TextBox9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox9.Location = New System.Drawing.Point(76, 151)
        Me.TextBox9.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(148, 20)
        Me.TextBox9.TabIndex = 61
        '
        'Label23
        '
        Me.Label23.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label23.Location = New System.Drawing.Point(14, 137)
        Me.Label23.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(62, 13)
        Me.Label23.TabIndex = 58
        Me.Label23.Text = "Phone"
        '
        'TextBox10
        '
        Me.TextBox10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox10.Location = New System.Drawing.Point(76, 136)
        Me.TextBox10.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(148, 20)
        Me.TextBox10.TabIndex = 59
        '
        'Label18
        '
        Me.Label18.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label18.Location = New System.Drawing.Point(14, 122)
        Me.Label18.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(62, 13)
        Me.Label18.TabIndex = 56
        Me.Label18.Text = "Address (3)"
        '
        'TextBox5
        '
        Me.TextBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox5.Location = New System.Drawing.Point(76, 121)
        Me.TextBox5.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(148, 20)
        Me.TextBox5.TabIndex = 57
        '
        'Label19
        '
        Me.Label19.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label19.Location = New System.Drawing.Point(14, 107)
        Me.Label19.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(62, 13)
        Me.Label19.TabIndex = 54
        Me.Label19.Text = "Address (2)"
        '
        'TextBox6
        '
        Me.TextBox6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox6.Location = New System.Drawing.Point(76, 105)
        Me.TextBox6.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(148, 20)
        Me.TextBox6.TabIndex = 55
        '
        'Label20
        '
        Me.Label20.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label20.Location = New System.Drawing.Point(14, 91)
        Me.Label20.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(62, 13)
        Me.Label20.TabIndex = 52
        Me.Label20.Text = "Address (1)"
        '
        'TextBox7
        '
        Me.TextBox7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox7.Location = New System.Drawing.Point(76, 91)
        Me.TextBox7.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(148, 20)
        Me.TextBox7.TabIndex = 53
        '
        'Label21
        '
        Me.Label21.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label21.Location = New System.Drawing.Point(14, 78)
        Me.Label21.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(62, 13)
        Me.Label21.TabIndex = 50
        Me.Label21.Text = "Company"
        '
        'TextBox8
        '
        Me.TextBox8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox8.Location = New System.Drawing.Point(76, 77)
        Me.TextBox8.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(148, 20)
        Me.TextBox8.TabIndex = 51
        '
        'Label17
        '
        Me.Label17.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label17.Location = New System.Drawing.Point(14, 62)
        Me.Label17.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(62, 13)
        Me.Label17.TabIndex = 48
        Me.Label17.Text = "Department"
        '
        'TextBox4
        '
        Me.TextBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox4.Location = New System.Drawing.Point(76, 61)
        Me.TextBox4.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(148, 20)
        Me.TextBox4.TabIndex = 49
        '
        'Label16
        '
        Me.Label16.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label16.Location = New System.Drawing.Point(14, 47)
        Me.Label16.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(62, 13)
        Me.Label16.TabIndex = 46
        Me.Label16.Text = "Job Title"
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(76, 47)
        Me.TextBox3.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(148, 20)
        Me.TextBox3.TabIndex = 47
        '
        'Label15
        '
        Me.Label15.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label15.Location = New System.Drawing.Point(14, 33)
        Me.Label15.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(62, 13)
        Me.Label15.TabIndex = 44
        Me.Label15.Text = "Last Name"
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(76, 32)
        Me.TextBox2.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(148, 20)
        Me.TextBox2.TabIndex = 45
        '
        'Label9
        '
        Me.Label9.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label9.Location = New System.Drawing.Point(14, 19)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 41
        Me.Label9.Text = "First Name"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(76, 18)
        Me.TextBox1.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(148, 20)
        Me.TextBox1.TabIndex = 43
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label10.Location = New System.Drawing.Point(303, 99)
        Me.Label10.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(102, 13)
        Me.Label10.TabIndex = 42
        Me.Label10.Text = "Email Integration"
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox4.Location = New System.Drawing.Point(13, 170)
        Me.CheckBox4.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(186, 17)
        Me.CheckBox4.TabIndex = 76
        Me.CheckBox4.Text = "Automaticaly File Email at Startup"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'DefaultContactsName
        '
        Me.DefaultContactsName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DefaultContactsName.Location = New System.Drawing.Point(414, 181)
        Me.DefaultContactsName.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DefaultContactsName.Name = "DefaultContactsName"
        Me.DefaultContactsName.ReadOnly = True
        Me.DefaultContactsName.Size = New System.Drawing.Size(253, 20)
        Me.DefaultContactsName.TabIndex = 117
        '
        'DefaultContacts
        '
        Me.DefaultContacts.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DefaultContacts.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DefaultContacts.ForeColor = System.Drawing.SystemColors.Desktop
        Me.DefaultContacts.Location = New System.Drawing.Point(414, 159)
        Me.DefaultContacts.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DefaultContacts.Name = "DefaultContacts"
        Me.DefaultContacts.Size = New System.Drawing.Size(176, 20)
        Me.DefaultContacts.TabIndex = 116
        Me.DefaultContacts.Text = "Select Default Personal Contacts"
        Me.DefaultContacts.UseVisualStyleBackColor = True
        '
        'InboxName
        '
        Me.InboxName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InboxName.Location = New System.Drawing.Point(414, 139)
        Me.InboxName.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.InboxName.Name = "InboxName"
        Me.InboxName.ReadOnly = True
        Me.InboxName.Size = New System.Drawing.Size(253, 20)
        Me.InboxName.TabIndex = 115
        '
        'DefaultInbox
        '
        Me.DefaultInbox.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.DefaultInbox.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DefaultInbox.ForeColor = System.Drawing.SystemColors.Desktop
        Me.DefaultInbox.Location = New System.Drawing.Point(414, 116)
        Me.DefaultInbox.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DefaultInbox.Name = "DefaultInbox"
        Me.DefaultInbox.Size = New System.Drawing.Size(175, 20)
        Me.DefaultInbox.TabIndex = 114
        Me.DefaultInbox.Text = "Select Alternate Inbox"
        Me.DefaultInbox.UseVisualStyleBackColor = True
        '
        'LoadCRM
        '
        Me.LoadCRM.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadCRM.ForeColor = System.Drawing.SystemColors.Desktop
        Me.LoadCRM.Location = New System.Drawing.Point(309, 223)
        Me.LoadCRM.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.LoadCRM.Name = "LoadCRM"
        Me.LoadCRM.Size = New System.Drawing.Size(135, 21)
        Me.LoadCRM.TabIndex = 118
        Me.LoadCRM.Text = "Load CRM at Startup"
        Me.LoadCRM.UseVisualStyleBackColor = True
        '
        'NetSuite
        '
        Me.NetSuite.Image = CType(resources.GetObject("NetSuite.Image"), System.Drawing.Image)
        Me.NetSuite.Location = New System.Drawing.Point(633, 87)
        Me.NetSuite.Name = "NetSuite"
        Me.NetSuite.Size = New System.Drawing.Size(34, 34)
        Me.NetSuite.TabIndex = 119
        Me.NetSuite.UseVisualStyleBackColor = True
        Me.NetSuite.Visible = False
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label42.Location = New System.Drawing.Point(119, 92)
        Me.Label42.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(86, 13)
        Me.Label42.TabIndex = 120
        Me.Label42.Text = "Attachment Path"
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Button6.Location = New System.Drawing.Point(208, 88)
        Me.Button6.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(48, 21)
        Me.Button6.TabIndex = 121
        Me.Button6.Text = "Select"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'OneDrivePath
        '
        Me.OneDrivePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OneDrivePath.Location = New System.Drawing.Point(260, 90)
        Me.OneDrivePath.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.OneDrivePath.Name = "OneDrivePath"
        Me.OneDrivePath.Size = New System.Drawing.Size(170, 20)
        Me.OneDrivePath.TabIndex = 122
        '
        'DisableWorkFlow
        '
        Me.DisableWorkFlow.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisableWorkFlow.ForeColor = System.Drawing.SystemColors.Desktop
        Me.DisableWorkFlow.Location = New System.Drawing.Point(448, 222)
        Me.DisableWorkFlow.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.DisableWorkFlow.Name = "DisableWorkFlow"
        Me.DisableWorkFlow.Size = New System.Drawing.Size(135, 21)
        Me.DisableWorkFlow.TabIndex = 123
        Me.DisableWorkFlow.Text = "Disable WorkFlow"
        Me.DisableWorkFlow.UseVisualStyleBackColor = True
        '
        'PlannerTask
        '
        Me.PlannerTask.AutoSize = True
        Me.PlannerTask.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PlannerTask.Location = New System.Drawing.Point(452, 2)
        Me.PlannerTask.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.PlannerTask.Name = "PlannerTask"
        Me.PlannerTask.Size = New System.Drawing.Size(92, 17)
        Me.PlannerTask.TabIndex = 90
        Me.PlannerTask.Text = "Planner Tasks"
        Me.PlannerTask.UseVisualStyleBackColor = True
        '
        'SalesOutlookFolderSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.CancelButton = Me.Button5
        Me.ClientSize = New System.Drawing.Size(696, 287)
        Me.Controls.Add(Me.UserInfoPanel)
        Me.Controls.Add(Me.BigButtonPanel)
        Me.Controls.Add(Me.LoadCRM)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CopyContacts)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.InternalEmail)
        Me.Controls.Add(Me.SentEmails)
        Me.Controls.Add(Me.SaveIncomingEmail)
        Me.Controls.Add(Me.DesktopSearch)
        Me.Controls.Add(Me.Alignment)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.UserName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.SystemFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.AccountProfiles)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SelectFolder)
        Me.Controls.Add(Me.DefaultContactsName)
        Me.Controls.Add(Me.DefaultContacts)
        Me.Controls.Add(Me.InboxName)
        Me.Controls.Add(Me.DefaultInbox)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.NetSuite)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.OneDrivePath)
        Me.Controls.Add(Me.Label42)
        Me.Controls.Add(Me.DisableWorkFlow)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
        Me.Name = "SalesOutlookFolderSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SalesOutlook Folder Settings"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.BigButtonPanel.ResumeLayout(False)
        Me.BigButtonPanel.PerformLayout()
        Me.UserInfoPanel.ResumeLayout(False)
        Me.UserInfoPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
