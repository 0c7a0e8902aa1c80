<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ContactReminder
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ContactReminder))
        Me.MetroButton1 = New MetroFramework.Controls.MetroButton()
        Me.DismIssButton = New System.Windows.Forms.Button()
        Me.SnoozeTime = New System.Windows.Forms.ComboBox()
        Me.SnoozeButton = New System.Windows.Forms.Button()
        Me.ContactReminders = New System.Windows.Forms.DataGridView()
        Me.SubJectText = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Type = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Flag = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.ContactReminders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MetroButton1
        '
        Me.MetroButton1.Location = New System.Drawing.Point(0, 0)
        Me.MetroButton1.Name = "MetroButton1"
        Me.MetroButton1.TabIndex = 0
        Me.MetroButton1.UseSelectable = True
        '
        'DismIssButton
        '
        Me.DismIssButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.DismIssButton.Location = New System.Drawing.Point(335, 289)
        Me.DismIssButton.Name = "DismIssButton"
        Me.DismIssButton.Size = New System.Drawing.Size(75, 23)
        Me.DismIssButton.TabIndex = 1
        Me.DismIssButton.Text = "Dismiss"
        Me.DismIssButton.UseVisualStyleBackColor = True
        '
        'SnoozeTime
        '
        Me.SnoozeTime.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SnoozeTime.FormattingEnabled = True
        Me.SnoozeTime.Items.AddRange(New Object() {"1 day", "2 days", "3 days", "4 days", "5 days", "1 week", "2 weeks", "1 month", "2 months"})
        Me.SnoozeTime.Location = New System.Drawing.Point(25, 289)
        Me.SnoozeTime.Name = "SnoozeTime"
        Me.SnoozeTime.Size = New System.Drawing.Size(162, 21)
        Me.SnoozeTime.TabIndex = 2
        Me.SnoozeTime.Text = "1 day"
        '
        'SnoozeButton
        '
        Me.SnoozeButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SnoozeButton.Location = New System.Drawing.Point(193, 287)
        Me.SnoozeButton.Name = "SnoozeButton"
        Me.SnoozeButton.Size = New System.Drawing.Size(75, 23)
        Me.SnoozeButton.TabIndex = 3
        Me.SnoozeButton.Text = "Snooze"
        Me.SnoozeButton.UseVisualStyleBackColor = True
        '
        'ContactReminders
        '
        Me.ContactReminders.AllowUserToAddRows = False
        Me.ContactReminders.AllowUserToDeleteRows = False
        Me.ContactReminders.AllowUserToOrderColumns = True
        Me.ContactReminders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ContactReminders.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ContactReminders.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Sunken
        Me.ContactReminders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ContactReminders.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column3, Me.Type, Me.ID, Me.Flag})
        Me.ContactReminders.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.ContactReminders.Location = New System.Drawing.Point(16, 34)
        Me.ContactReminders.Name = "ContactReminders"
        Me.ContactReminders.ReadOnly = True
        Me.ContactReminders.RowHeadersVisible = False
        Me.ContactReminders.RowHeadersWidth = 62
        Me.ContactReminders.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ContactReminders.Size = New System.Drawing.Size(560, 245)
        Me.ContactReminders.TabIndex = 4
        '
        'SubJectText
        '
        Me.SubJectText.AutoSize = True
        Me.SubJectText.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SubJectText.Location = New System.Drawing.Point(12, 7)
        Me.SubJectText.Name = "SubJectText"
        Me.SubJectText.Size = New System.Drawing.Size(0, 24)
        Me.SubJectText.TabIndex = 5
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button1.Location = New System.Drawing.Point(416, 289)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Dismiss All"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Column1
        '
        Me.Column1.FillWeight = 120.0!
        Me.Column1.HeaderText = "Name"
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
        'Flag
        '
        Me.Flag.HeaderText = "Flag"
        Me.Flag.Name = "Flag"
        Me.Flag.ReadOnly = True
        '
        'ContactReminder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 322)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.SubJectText)
        Me.Controls.Add(Me.ContactReminders)
        Me.Controls.Add(Me.SnoozeButton)
        Me.Controls.Add(Me.SnoozeTime)
        Me.Controls.Add(Me.DismIssButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ContactReminder"
        Me.Text = "CRM Reminders (Flag Reminder on items)"
        CType(Me.ContactReminders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MetroButton1 As MetroFramework.Controls.MetroButton
    Friend WithEvents DismIssButton As System.Windows.Forms.Button
    Friend WithEvents SnoozeTime As System.Windows.Forms.ComboBox
    Friend WithEvents SnoozeButton As System.Windows.Forms.Button
    Friend WithEvents ContactReminders As System.Windows.Forms.DataGridView

    Friend WithEvents SubJectText As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Type As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Flag As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
