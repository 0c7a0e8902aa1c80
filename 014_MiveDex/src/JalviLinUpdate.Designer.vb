<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JalviLinUpdate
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
    'It can be modified using Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JalviLinUpdate))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.No = New System.Windows.Forms.Button()
        Me.Yes = New System.Windows.Forms.Button()
        Me.CurrentVersion = New System.Windows.Forms.Label()
        Me.NewVersion = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DoNotSHowUpdate = New System.Windows.Forms.CheckBox()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(413, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "A New JalviLin Update is available. Do you want to Install it now?"
        '
        'No
        '
        Me.No.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.No.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.No.Location = New System.Drawing.Point(235, 323)
        Me.No.Name = "No"
        Me.No.Size = New System.Drawing.Size(75, 23)
        Me.No.TabIndex = 4
        Me.No.Text = "No"
        Me.No.UseVisualStyleBackColor = False
        '
        'Yes
        '
        Me.Yes.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Yes.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Yes.Location = New System.Drawing.Point(154, 323)
        Me.Yes.Name = "Yes"
        Me.Yes.Size = New System.Drawing.Size(75, 23)
        Me.Yes.TabIndex = 3
        Me.Yes.Text = "Yes"
        Me.Yes.UseVisualStyleBackColor = False
        '
        'CurrentVersion
        '
        Me.CurrentVersion.AutoSize = True
        Me.CurrentVersion.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.CurrentVersion.Location = New System.Drawing.Point(332, 79)
        Me.CurrentVersion.Name = "CurrentVersion"
        Me.CurrentVersion.Size = New System.Drawing.Size(19, 13)
        Me.CurrentVersion.TabIndex = 10
        Me.CurrentVersion.Text = "10"
        '
        'NewVersion
        '
        Me.NewVersion.AutoSize = True
        Me.NewVersion.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.NewVersion.Location = New System.Drawing.Point(63, 79)
        Me.NewVersion.Name = "NewVersion"
        Me.NewVersion.Size = New System.Drawing.Size(19, 13)
        Me.NewVersion.TabIndex = 9
        Me.NewVersion.Text = "10"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label3.Location = New System.Drawing.Point(313, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Current Version"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label2.Location = New System.Drawing.Point(47, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "New Version"
        '
        'DoNotSHowUpdate
        '
        Me.DoNotSHowUpdate.AutoSize = True
        Me.DoNotSHowUpdate.Location = New System.Drawing.Point(172, 352)
        Me.DoNotSHowUpdate.Name = "DoNotSHowUpdate"
        Me.DoNotSHowUpdate.Size = New System.Drawing.Size(120, 17)
        Me.DoNotSHowUpdate.TabIndex = 11
        Me.DoNotSHowUpdate.Text = "Do Not Show Again"
        Me.DoNotSHowUpdate.UseVisualStyleBackColor = True
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.BalloonTipText = "New JalviLin Update. Click Here."
        Me.NotifyIcon1.BalloonTipTitle = "New JalviLin Update is Available. "
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "JalviLin"
        Me.NotifyIcon1.Visible = True
        '
        'JalviLinUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(436, 372)
        Me.Controls.Add(Me.DoNotSHowUpdate)
        Me.Controls.Add(Me.CurrentVersion)
        Me.Controls.Add(Me.NewVersion)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.No)
        Me.Controls.Add(Me.Yes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "JalviLinUpdate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New JalviLin Update"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents No As System.Windows.Forms.Button
    Friend WithEvents Yes As System.Windows.Forms.Button
    Friend WithEvents CurrentVersion As System.Windows.Forms.Label
    Friend WithEvents NewVersion As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DoNotSHowUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
End Class
