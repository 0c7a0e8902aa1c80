<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WorkFlowReminder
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ContactReminders = New System.Windows.Forms.DataGridView()
        Me.Contact = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Account = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SnoozeButton = New System.Windows.Forms.Button()
        Me.SnoozeTime = New System.Windows.Forms.ComboBox()
        Me.DismIssButton = New System.Windows.Forms.Button()
        Me.RunAll = New System.Windows.Forms.Button()
        Me.Run = New System.Windows.Forms.Button()
        CType(Me.ContactReminders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button1.Location = New System.Drawing.Point(404, 411)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 16
        Me.Button1.Text = "Dismiss All"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ContactReminders
        '
        Me.ContactReminders.AllowUserToAddRows = False
        Me.ContactReminders.AllowUserToDeleteRows = False
        Me.ContactReminders.AllowUserToOrderColumns = True
        Me.ContactReminders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ContactReminders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ContactReminders.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Sunken
        Me.ContactReminders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ContactReminders.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Contact, Me.Account, Me.Column1, Me.Column3, Me.Type, Me.ID})
        Me.ContactReminders.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.ContactReminders.Location = New System.Drawing.Point(12, 12)
        Me.ContactReminders.Name = "ContactReminders"
        Me.ContactReminders.ReadOnly = True
        Me.ContactReminders.RowHeadersVisible = False
        Me.ContactReminders.RowHeadersWidth = 62
        Me.ContactReminders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ContactReminders.Size = New System.Drawing.Size(691, 364)
        Me.ContactReminders.TabIndex = 15
        '
        'Contact
        '
        Me.Contact.FillWeight = 99.46809!
        Me.Contact.HeaderText = "Contact"
        Me.Contact.Name = "Contact"
        Me.Contact.ReadOnly = True
        '
        'Account
        '
        Me.Account.HeaderText = "Account"
        Me.Account.Name = "Account"
        Me.Account.ReadOnly = True
        '
        'Column1
        '
        Me.Column1.FillWeight = 150.0!
        Me.Column1.HeaderText = "Email"
        Me.Column1.MinimumWidth = 8
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column3
        '
        Me.Column3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Column3.HeaderText = "Reminder"
        Me.Column3.MinimumWidth = 8
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 77
        '
        'Type
        '
        Me.Type.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Type.HeaderText = "Type"
        Me.Type.Name = "Type"
        Me.Type.ReadOnly = True
        Me.Type.Width = 56
        '
        'ID
        '
        Me.ID.HeaderText = ""
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Visible = False
        '
        'SnoozeButton
        '
        Me.SnoozeButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SnoozeButton.Location = New System.Drawing.Point(262, 392)
        Me.SnoozeButton.Name = "SnoozeButton"
        Me.SnoozeButton.Size = New System.Drawing.Size(75, 23)
        Me.SnoozeButton.TabIndex = 14
        Me.SnoozeButton.Text = "Snooze"
        Me.SnoozeButton.UseVisualStyleBackColor = True
        '
        'SnoozeTime
        '
        Me.SnoozeTime.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SnoozeTime.FormattingEnabled = True
        Me.SnoozeTime.Items.AddRange(New Object() {"1 day", "2 days", "3 days", "4 days", "5 days", "1 week", "2 weeks", "1 month", "2 months"})
        Me.SnoozeTime.Location = New System.Drawing.Point(94, 394)
        Me.SnoozeTime.Name = "SnoozeTime"
        Me.SnoozeTime.Size = New System.Drawing.Size(162, 21)
        Me.SnoozeTime.TabIndex = 13
        Me.SnoozeTime.Text = "1 day"
        '
        'DismIssButton
        '
        Me.DismIssButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.DismIssButton.Location = New System.Drawing.Point(404, 382)
        Me.DismIssButton.Name = "DismIssButton"
        Me.DismIssButton.Size = New System.Drawing.Size(75, 23)
        Me.DismIssButton.TabIndex = 12
        Me.DismIssButton.Text = "Dismiss"
        Me.DismIssButton.UseVisualStyleBackColor = True
        '
        'RunAll
        '
        Me.RunAll.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.RunAll.Location = New System.Drawing.Point(553, 411)
        Me.RunAll.Name = "RunAll"
        Me.RunAll.Size = New System.Drawing.Size(92, 23)
        Me.RunAll.TabIndex = 17
        Me.RunAll.Text = "Send All"
        Me.RunAll.UseVisualStyleBackColor = True
        '
        'Run
        '
        Me.Run.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Run.Location = New System.Drawing.Point(553, 382)
        Me.Run.Name = "Run"
        Me.Run.Size = New System.Drawing.Size(92, 23)
        Me.Run.TabIndex = 18
        Me.Run.Text = "Send Selected"
        Me.Run.UseVisualStyleBackColor = True
        '
        'WorkFlowReminder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(730, 438)
        Me.Controls.Add(Me.Run)
        Me.Controls.Add(Me.RunAll)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ContactReminders)
        Me.Controls.Add(Me.SnoozeButton)
        Me.Controls.Add(Me.SnoozeTime)
        Me.Controls.Add(Me.DismIssButton)
        Me.Name = "WorkFlowReminder"
        Me.Text = "Emails to Send Out"
        CType(Me.ContactReminders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ContactReminders As System.Windows.Forms.DataGridView
    Friend WithEvents SnoozeButton As System.Windows.Forms.Button
    Friend WithEvents SnoozeTime As System.Windows.Forms.ComboBox
    Friend WithEvents DismIssButton As System.Windows.Forms.Button
    Friend WithEvents RunAll As System.Windows.Forms.Button
    Friend WithEvents Run As System.Windows.Forms.Button
    Friend WithEvents Contact As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Account As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents [Type] As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
