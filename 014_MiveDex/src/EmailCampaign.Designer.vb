<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailCampaign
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailCampaign))
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.OpenEmails = New System.Windows.Forms.CheckBox
        Me.TemplatesView = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ReadReceipt = New System.Windows.Forms.CheckBox
        Me.DeliveryReceipt = New System.Windows.Forms.CheckBox
        Me.AddaTask = New System.Windows.Forms.CheckBox
        Me.RecurringCampaign = New System.Windows.Forms.CheckBox
        Me.RecurringType = New System.Windows.Forms.ComboBox
        Me.cbSpacing = New System.Windows.Forms.ComboBox
        CType(Me.TemplatesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(257, 548)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(92, 23)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(157, 548)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 23)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Load Campaign"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(32, 55)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(468, 21)
        Me.ComboBox1.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(29, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(457, 36)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Please select an email campaign from the list below.  Click the Load Campaign but" & _
            "ton to generate pre-formatted emails for the selected contact."
        '
        'OpenEmails
        '
        Me.OpenEmails.AutoSize = True
        Me.OpenEmails.Checked = True
        Me.OpenEmails.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OpenEmails.Location = New System.Drawing.Point(257, 439)
        Me.OpenEmails.Name = "OpenEmails"
        Me.OpenEmails.Size = New System.Drawing.Size(160, 17)
        Me.OpenEmails.TabIndex = 8
        Me.OpenEmails.Text = "Open Item (manual approve)"
        Me.OpenEmails.UseVisualStyleBackColor = True
        '
        'TemplatesView
        '
        Me.TemplatesView.AllowUserToOrderColumns = True
        Me.TemplatesView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.TemplatesView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        Me.TemplatesView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TemplatesView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Type})
        Me.TemplatesView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.TemplatesView.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.TemplatesView.Location = New System.Drawing.Point(9, 109)
        Me.TemplatesView.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TemplatesView.Name = "TemplatesView"
        Me.TemplatesView.RowHeadersVisible = False
        Me.TemplatesView.RowHeadersWidth = 62
        Me.TemplatesView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.TemplatesView.Size = New System.Drawing.Size(508, 312)
        Me.TemplatesView.TabIndex = 10
        '
        'Column1
        '
        Me.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Column1.FillWeight = 80.0!
        Me.Column1.HeaderText = "Subject"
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
        Me.Column3.Name = "Column3"
        '
        'Type
        '
        Me.Type.FillWeight = 10.0!
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        '
        'ReadReceipt
        '
        Me.ReadReceipt.AutoSize = True
        Me.ReadReceipt.Location = New System.Drawing.Point(105, 462)
        Me.ReadReceipt.Name = "ReadReceipt"
        Me.ReadReceipt.Size = New System.Drawing.Size(114, 17)
        Me.ReadReceipt.TabIndex = 11
        Me.ReadReceipt.Text = "Add Read Receipt"
        Me.ReadReceipt.UseVisualStyleBackColor = True
        '
        'DeliveryReceipt
        '
        Me.DeliveryReceipt.AutoSize = True
        Me.DeliveryReceipt.Location = New System.Drawing.Point(105, 439)
        Me.DeliveryReceipt.Name = "DeliveryReceipt"
        Me.DeliveryReceipt.Size = New System.Drawing.Size(135, 17)
        Me.DeliveryReceipt.TabIndex = 12
        Me.DeliveryReceipt.Text = "Add a Delivery Receipt"
        Me.DeliveryReceipt.UseVisualStyleBackColor = True
        '
        'AddaTask
        '
        Me.AddaTask.AutoSize = True
        Me.AddaTask.Location = New System.Drawing.Point(257, 462)
        Me.AddaTask.Name = "AddaTask"
        Me.AddaTask.Size = New System.Drawing.Size(149, 17)
        Me.AddaTask.TabIndex = 13
        Me.AddaTask.Text = "Add a Task For Follow Up"
        Me.AddaTask.UseVisualStyleBackColor = True
        '
        'RecurringCampaign
        '
        Me.RecurringCampaign.AutoSize = True
        Me.RecurringCampaign.Location = New System.Drawing.Point(105, 498)
        Me.RecurringCampaign.Name = "RecurringCampaign"
        Me.RecurringCampaign.Size = New System.Drawing.Size(155, 17)
        Me.RecurringCampaign.TabIndex = 14
        Me.RecurringCampaign.Text = "Set as Recurring Campaign"
        Me.RecurringCampaign.UseVisualStyleBackColor = True
        '
        'RecurringType
        '
        Me.RecurringType.FormattingEnabled = True
        Me.RecurringType.Items.AddRange(New Object() {"Daily", "Weekly", "Monthly", "Yearly"})
        Me.RecurringType.Location = New System.Drawing.Point(266, 494)
        Me.RecurringType.Name = "RecurringType"
        Me.RecurringType.Size = New System.Drawing.Size(121, 21)
        Me.RecurringType.TabIndex = 15
        Me.RecurringType.Text = "Yearly"
        Me.RecurringType.Visible = False
        '
        'cbSpacing
        '
        Me.cbSpacing.FormattingEnabled = True
        Me.cbSpacing.Items.AddRange(New Object() {"Weekly", "Monthly", "Quarterly"})
        Me.cbSpacing.Location = New System.Drawing.Point(32, 82)
        Me.cbSpacing.Name = "cbSpacing"
        Me.cbSpacing.Size = New System.Drawing.Size(468, 21)
        Me.cbSpacing.TabIndex = 16
        Me.cbSpacing.TabStop = False
        Me.cbSpacing.Text = "Weekly"
        '
        'EmailCampaign
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 583)
        Me.Controls.Add(Me.cbSpacing)
        Me.Controls.Add(Me.RecurringType)
        Me.Controls.Add(Me.RecurringCampaign)
        Me.Controls.Add(Me.AddaTask)
        Me.Controls.Add(Me.DeliveryReceipt)
        Me.Controls.Add(Me.ReadReceipt)
        Me.Controls.Add(Me.TemplatesView)
        Me.Controls.Add(Me.OpenEmails)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EmailCampaign"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sales Workflow"
        Me.TopMost = True
        CType(Me.TemplatesView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OpenEmails As System.Windows.Forms.CheckBox
    Friend WithEvents TemplatesView As System.Windows.Forms.DataGridView
    Friend WithEvents ReadReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents DeliveryReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents AddaTask As System.Windows.Forms.CheckBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RecurringCampaign As System.Windows.Forms.CheckBox
    Friend WithEvents RecurringType As System.Windows.Forms.ComboBox
    Friend WithEvents cbSpacing As System.Windows.Forms.ComboBox
End Class
