<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SetFilter))
        Me.FilterText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SetFilters = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FilterField = New System.Windows.Forms.TextBox()
        Me.ClearFilter = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'FilterText
        '
        Me.FilterText.Location = New System.Drawing.Point(112, 37)
        Me.FilterText.Name = "FilterText"
        Me.FilterText.Size = New System.Drawing.Size(162, 20)
        Me.FilterText.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Enter Filter Name"
        '
        'SetFilters
        '
        Me.SetFilters.Location = New System.Drawing.Point(41, 109)
        Me.SetFilters.Name = "SetFilters"
        Me.SetFilters.Size = New System.Drawing.Size(75, 23)
        Me.SetFilters.TabIndex = 2
        Me.SetFilters.Text = "Set Filters"
        Me.SetFilters.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(82, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Enter Filter Field"
        '
        'FilterField
        '
        Me.FilterField.Location = New System.Drawing.Point(112, 63)
        Me.FilterField.Name = "FilterField"
        Me.FilterField.Size = New System.Drawing.Size(162, 20)
        Me.FilterField.TabIndex = 3
        Me.FilterField.Text = "Team"
        '
        'ClearFilter
        '
        Me.ClearFilter.Location = New System.Drawing.Point(172, 109)
        Me.ClearFilter.Name = "ClearFilter"
        Me.ClearFilter.Size = New System.Drawing.Size(75, 23)
        Me.ClearFilter.TabIndex = 5
        Me.ClearFilter.Text = "Clear Filters"
        Me.ClearFilter.UseVisualStyleBackColor = True
        '
        'SetFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(325, 226)
        Me.Controls.Add(Me.ClearFilter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.FilterField)
        Me.Controls.Add(Me.SetFilters)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FilterText)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "SetFilter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Set SalesOutlook Filters"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents FilterText As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SetFilters As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FilterField As System.Windows.Forms.TextBox
    Friend WithEvents ClearFilter As System.Windows.Forms.Button
End Class
