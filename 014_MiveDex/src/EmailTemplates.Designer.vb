<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailTemplates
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailTemplates))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.DeliveryRequest = New System.Windows.Forms.CheckBox()
        Me.ReadReceipt = New System.Windows.Forms.CheckBox()
        Me.toUser = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(33, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(457, 36)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Please select an email template from the list below.  Click the Load Template but" & _
    "ton to generate a pre-formatted email for the selected contact."
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(36, 48)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(468, 21)
        Me.ComboBox1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(132, 156)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Load Template"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(232, 156)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(92, 23)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'DeliveryRequest
        '
        Me.DeliveryRequest.AutoSize = True
        Me.DeliveryRequest.Location = New System.Drawing.Point(144, 90)
        Me.DeliveryRequest.Name = "DeliveryRequest"
        Me.DeliveryRequest.Size = New System.Drawing.Size(135, 17)
        Me.DeliveryRequest.TabIndex = 12
        Me.DeliveryRequest.Text = "Add a Delivery Receipt"
        Me.DeliveryRequest.UseVisualStyleBackColor = True
        '
        'ReadReceipt
        '
        Me.ReadReceipt.AutoSize = True
        Me.ReadReceipt.Location = New System.Drawing.Point(144, 108)
        Me.ReadReceipt.Name = "ReadReceipt"
        Me.ReadReceipt.Size = New System.Drawing.Size(114, 17)
        Me.ReadReceipt.TabIndex = 14
        Me.ReadReceipt.Text = "Add Read Receipt"
        Me.ReadReceipt.UseVisualStyleBackColor = True
        '
        'toUser
        '
        Me.toUser.AutoSize = True
        Me.toUser.Location = New System.Drawing.Point(419, 94)
        Me.toUser.Name = "toUser"
        Me.toUser.Size = New System.Drawing.Size(0, 13)
        Me.toUser.TabIndex = 13
        Me.toUser.Visible = False
        '
        'EmailTemplates
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(527, 191)
        Me.Controls.Add(Me.ReadReceipt)
        Me.Controls.Add(Me.toUser)
        Me.Controls.Add(Me.DeliveryRequest)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EmailTemplates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Email Templates"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents DeliveryRequest As System.Windows.Forms.CheckBox
    Friend WithEvents ReadReceipt As System.Windows.Forms.CheckBox


    Friend WithEvents toUser As System.Windows.Forms.Label
End Class
