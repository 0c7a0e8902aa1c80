<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailBlast
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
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
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailBlast))
        Me.Button2 = New System.Windows.Forms.Button
        Me.CreateEmailBlast = New System.Windows.Forms.Button
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.MyDate = New System.Windows.Forms.DateTimePicker
        Me.Label2 = New System.Windows.Forms.Label
        Me.MyTIme = New System.Windows.Forms.DateTimePicker
        Me.AutoFile = New System.Windows.Forms.CheckBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.CurrentEmail = New System.Windows.Forms.Label
        Me.Button5 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.SelectEmailAll = New System.Windows.Forms.CheckBox
        Me.ReadReceipt = New System.Windows.Forms.CheckBox
        Me.DeliveryRequest = New System.Windows.Forms.CheckBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.cbSpacing = New System.Windows.Forms.ComboBox
        Me.RecurringType = New System.Windows.Forms.ComboBox
        Me.RecurringCampaign = New System.Windows.Forms.CheckBox
        Me.SelectAlliteminCurrentView = New System.Windows.Forms.CheckBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.DeliveryReceipt = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.OpenEmails = New System.Windows.Forms.CheckBox
        Me.TemplatesView = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Button1 = New System.Windows.Forms.Button
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.BindingSource1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.TemplatesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(197, 419)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(92, 23)
        Me.Button2.TabIndex = 16
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CreateEmailBlast
        '
        Me.CreateEmailBlast.Location = New System.Drawing.Point(138, 364)
        Me.CreateEmailBlast.Name = "CreateEmailBlast"
        Me.CreateEmailBlast.Size = New System.Drawing.Size(211, 23)
        Me.CreateEmailBlast.TabIndex = 15
        Me.CreateEmailBlast.Text = "Create Email for all Selected Items"
        Me.CreateEmailBlast.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(30, 70)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(444, 21)
        Me.ComboBox1.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(96, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(272, 21)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Please select an email template from the list below.  "
        '
        'MyDate
        '
        Me.MyDate.AllowDrop = True
        Me.MyDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.MyDate.Location = New System.Drawing.Point(149, 317)
        Me.MyDate.Name = "MyDate"
        Me.MyDate.Size = New System.Drawing.Size(88, 20)
        Me.MyDate.TabIndex = 18
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(160, 292)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Date and Time to send the email"
        '
        'MyTIme
        '
        Me.MyTIme.AllowDrop = True
        Me.MyTIme.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.MyTIme.Location = New System.Drawing.Point(242, 317)
        Me.MyTIme.Name = "MyTIme"
        Me.MyTIme.ShowUpDown = True
        Me.MyTIme.Size = New System.Drawing.Size(88, 20)
        Me.MyTIme.TabIndex = 20
        '
        'AutoFile
        '
        Me.AutoFile.AutoSize = True
        Me.AutoFile.Checked = True
        Me.AutoFile.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AutoFile.Location = New System.Drawing.Point(149, 203)
        Me.AutoFile.Name = "AutoFile"
        Me.AutoFile.Size = New System.Drawing.Size(157, 17)
        Me.AutoFile.TabIndex = 21
        Me.AutoFile.Text = "Trun Off Auto Filing of Email"
        Me.AutoFile.UseVisualStyleBackColor = True
        Me.AutoFile.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(2, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(511, 545)
        Me.TabControl1.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage1.Controls.Add(Me.CurrentEmail)
        Me.TabPage1.Controls.Add(Me.Button5)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Button4)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.SelectEmailAll)
        Me.TabPage1.Controls.Add(Me.ReadReceipt)
        Me.TabPage1.Controls.Add(Me.DeliveryRequest)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.AutoFile)
        Me.TabPage1.Controls.Add(Me.ComboBox1)
        Me.TabPage1.Controls.Add(Me.MyTIme)
        Me.TabPage1.Controls.Add(Me.CreateEmailBlast)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me.MyDate)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(503, 519)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Send Email Template"
        '
        'CurrentEmail
        '
        Me.CurrentEmail.AutoSize = True
        Me.CurrentEmail.Location = New System.Drawing.Point(135, 131)
        Me.CurrentEmail.Name = "CurrentEmail"
        Me.CurrentEmail.Size = New System.Drawing.Size(66, 13)
        Me.CurrentEmail.TabIndex = 31
        Me.CurrentEmail.Text = "Current User"
        Me.CurrentEmail.Visible = False
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(30, 126)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(89, 23)
        Me.Button5.TabIndex = 30
        Me.Button5.Text = "Choose Email"
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(135, 102)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 13)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Current User"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(30, 97)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(89, 23)
        Me.Button4.TabIndex = 28
        Me.Button4.Text = "Send As"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label4.Location = New System.Drawing.Point(124, 256)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(268, 13)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Click Here to Select All expanded Contacts in the View."
        '
        'SelectEmailAll
        '
        Me.SelectEmailAll.AutoSize = True
        Me.SelectEmailAll.Location = New System.Drawing.Point(149, 226)
        Me.SelectEmailAll.Name = "SelectEmailAll"
        Me.SelectEmailAll.Size = New System.Drawing.Size(172, 17)
        Me.SelectEmailAll.TabIndex = 25
        Me.SelectEmailAll.Text = "Select All Items in Current View"
        Me.SelectEmailAll.UseVisualStyleBackColor = True
        Me.SelectEmailAll.Visible = False
        '
        'ReadReceipt
        '
        Me.ReadReceipt.AutoSize = True
        Me.ReadReceipt.Location = New System.Drawing.Point(149, 183)
        Me.ReadReceipt.Name = "ReadReceipt"
        Me.ReadReceipt.Size = New System.Drawing.Size(114, 17)
        Me.ReadReceipt.TabIndex = 23
        Me.ReadReceipt.Text = "Add Read Receipt"
        Me.ReadReceipt.UseVisualStyleBackColor = True
        '
        'DeliveryRequest
        '
        Me.DeliveryRequest.AutoSize = True
        Me.DeliveryRequest.Location = New System.Drawing.Point(149, 165)
        Me.DeliveryRequest.Name = "DeliveryRequest"
        Me.DeliveryRequest.Size = New System.Drawing.Size(135, 17)
        Me.DeliveryRequest.TabIndex = 22
        Me.DeliveryRequest.Text = "Add a Delivery Receipt"
        Me.DeliveryRequest.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.cbSpacing)
        Me.TabPage2.Controls.Add(Me.RecurringType)
        Me.TabPage2.Controls.Add(Me.RecurringCampaign)
        Me.TabPage2.Controls.Add(Me.SelectAlliteminCurrentView)
        Me.TabPage2.Controls.Add(Me.Button3)
        Me.TabPage2.Controls.Add(Me.CheckBox2)
        Me.TabPage2.Controls.Add(Me.DeliveryReceipt)
        Me.TabPage2.Controls.Add(Me.CheckBox1)
        Me.TabPage2.Controls.Add(Me.OpenEmails)
        Me.TabPage2.Controls.Add(Me.TemplatesView)
        Me.TabPage2.Controls.Add(Me.Button1)
        Me.TabPage2.Controls.Add(Me.ComboBox2)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(503, 519)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Sales Workflow (Email Campaign)"
        '
        'cbSpacing
        '
        Me.cbSpacing.FormattingEnabled = True
        Me.cbSpacing.Items.AddRange(New Object() {"Weekly", "Monthly", "Quarterly"})
        Me.cbSpacing.Location = New System.Drawing.Point(19, 78)
        Me.cbSpacing.Name = "cbSpacing"
        Me.cbSpacing.Size = New System.Drawing.Size(468, 21)
        Me.cbSpacing.TabIndex = 27
        Me.cbSpacing.TabStop = False
        Me.cbSpacing.Text = "Weekly"
        '
        'RecurringType
        '
        Me.RecurringType.FormattingEnabled = True
        Me.RecurringType.Items.AddRange(New Object() {"Daily", "Weekly", "Monthly", "Yearly"})
        Me.RecurringType.Location = New System.Drawing.Point(275, 436)
        Me.RecurringType.Name = "RecurringType"
        Me.RecurringType.Size = New System.Drawing.Size(121, 21)
        Me.RecurringType.TabIndex = 26
        Me.RecurringType.Text = "Yearly"
        Me.RecurringType.Visible = False
        '
        'RecurringCampaign
        '
        Me.RecurringCampaign.AutoSize = True
        Me.RecurringCampaign.Location = New System.Drawing.Point(114, 440)
        Me.RecurringCampaign.Name = "RecurringCampaign"
        Me.RecurringCampaign.Size = New System.Drawing.Size(155, 17)
        Me.RecurringCampaign.TabIndex = 25
        Me.RecurringCampaign.Text = "Set as Recurring Campaign"
        Me.RecurringCampaign.UseVisualStyleBackColor = True
        '
        'SelectAlliteminCurrentView
        '
        Me.SelectAlliteminCurrentView.AutoSize = True
        Me.SelectAlliteminCurrentView.Location = New System.Drawing.Point(114, 417)
        Me.SelectAlliteminCurrentView.Name = "SelectAlliteminCurrentView"
        Me.SelectAlliteminCurrentView.Size = New System.Drawing.Size(172, 17)
        Me.SelectAlliteminCurrentView.TabIndex = 24
        Me.SelectAlliteminCurrentView.Text = "Select All Items in Current View"
        Me.SelectAlliteminCurrentView.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(138, 465)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(243, 23)
        Me.Button3.TabIndex = 23
        Me.Button3.Text = "Create Campaign for all Selected Contacts"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Checked = True
        Me.CheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox2.Location = New System.Drawing.Point(306, 489)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(157, 17)
        Me.CheckBox2.TabIndex = 22
        Me.CheckBox2.Text = "Trun Off Auto Filing of Email"
        Me.CheckBox2.UseVisualStyleBackColor = True
        Me.CheckBox2.Visible = False
        '
        'DeliveryReceipt
        '
        Me.DeliveryReceipt.AutoSize = True
        Me.DeliveryReceipt.Location = New System.Drawing.Point(114, 394)
        Me.DeliveryReceipt.Name = "DeliveryReceipt"
        Me.DeliveryReceipt.Size = New System.Drawing.Size(135, 17)
        Me.DeliveryReceipt.TabIndex = 20
        Me.DeliveryReceipt.Text = "Add a Delivery Receipt"
        Me.DeliveryReceipt.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(292, 394)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(114, 17)
        Me.CheckBox1.TabIndex = 19
        Me.CheckBox1.Text = "Add Read Receipt"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'OpenEmails
        '
        Me.OpenEmails.AutoSize = True
        Me.OpenEmails.Location = New System.Drawing.Point(292, 417)
        Me.OpenEmails.Name = "OpenEmails"
        Me.OpenEmails.Size = New System.Drawing.Size(147, 17)
        Me.OpenEmails.TabIndex = 18
        Me.OpenEmails.Text = "Open Emails Before Send"
        Me.OpenEmails.UseVisualStyleBackColor = True
        Me.OpenEmails.Visible = False
        '
        'TemplatesView
        '
        Me.TemplatesView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TemplatesView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        Me.TemplatesView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TemplatesView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Type})
        Me.TemplatesView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.TemplatesView.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TemplatesView.Location = New System.Drawing.Point(19, 110)
        Me.TemplatesView.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TemplatesView.Name = "TemplatesView"
        Me.TemplatesView.RowHeadersVisible = False
        Me.TemplatesView.RowHeadersWidth = 62
        Me.TemplatesView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TemplatesView.Size = New System.Drawing.Size(468, 278)
        Me.TemplatesView.TabIndex = 17
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Column1.FillWeight = 80.0!
        Me.Column1.HeaderText = "Email Template"
        Me.Column1.MinimumWidth = 150
        Me.Column1.Name = "Column1"
        Me.Column1.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Column1.Width = 240
        '
        'Column2
        '
        DataGridViewCellStyle1.Format = "g"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.Column2.DefaultCellStyle = DataGridViewCellStyle1
        Me.Column2.FillWeight = 10.0!
        Me.Column2.HeaderText = "Date to Send"
        Me.Column2.MinimumWidth = 15
        Me.Column2.Name = "Column2"
        '
        'Column3
        '
        Me.Column3.FillWeight = 10.0!
        Me.Column3.HeaderText = "Order"
        Me.Column3.MinimumWidth = 8
        Me.Column3.Name = "Column3"
        '
        'Type
        '
        Me.Type.FillWeight = 10.0!
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(198, 489)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(92, 23)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(19, 51)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(468, 21)
        Me.ComboBox2.TabIndex = 13
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(457, 36)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Please select an email campaign from the list below.  Click the Load Campaign but" & _
            "ton to generate pre-formatted emails for the selected contact."
        '
        'EmailBlast
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(513, 558)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EmailBlast"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create an email for all selected Contacts"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.TemplatesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSource1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents CreateEmailBlast As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MyDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MyTIme As System.Windows.Forms.DateTimePicker
    Friend WithEvents AutoFile As System.Windows.Forms.CheckBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TemplatesView As System.Windows.Forms.DataGridView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DeliveryReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents OpenEmails As System.Windows.Forms.CheckBox
    Friend WithEvents ReadReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents DeliveryRequest As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents SelectAlliteminCurrentView As System.Windows.Forms.CheckBox
    Friend WithEvents SelectEmailAll As System.Windows.Forms.CheckBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RecurringType As System.Windows.Forms.ComboBox
    Friend WithEvents RecurringCampaign As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BindingSource1 As System.Windows.Forms.BindingSource
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbSpacing As System.Windows.Forms.ComboBox
    Friend WithEvents CurrentEmail As System.Windows.Forms.Label
    Friend WithEvents Button5 As System.Windows.Forms.Button
End Class
