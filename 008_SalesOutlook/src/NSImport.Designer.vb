<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NSImport
    Inherits MetroFramework.Forms.MetroForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NSImport))
        Me.Import = New MetroFramework.Controls.MetroLink()
        Me.MyItems = New MetroFramework.Controls.MetroRadioButton()
        Me.AllItems = New MetroFramework.Controls.MetroRadioButton()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.MyName = New MetroFramework.Controls.MetroLabel()
        Me.SuspendLayout()
        '
        'Import
        '
        Me.Import.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Import.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Import.Image = CType(resources.GetObject("Import.Image"), System.Drawing.Image)
        Me.Import.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Import.Location = New System.Drawing.Point(63, 98)
        Me.Import.Name = "Import"
        Me.Import.Size = New System.Drawing.Size(137, 23)
        Me.Import.TabIndex = 27
        Me.Import.Text = "Import Items"
        Me.Import.UseSelectable = True
        '
        'MyItems
        '
        Me.MyItems.AutoSize = True
        Me.MyItems.Checked = True
        Me.MyItems.Location = New System.Drawing.Point(294, 98)
        Me.MyItems.Name = "MyItems"
        Me.MyItems.Size = New System.Drawing.Size(72, 15)
        Me.MyItems.TabIndex = 28
        Me.MyItems.TabStop = True
        Me.MyItems.Text = "My Items"
        Me.MyItems.UseSelectable = True
        '
        'AllItems
        '
        Me.AllItems.AutoSize = True
        Me.AllItems.Location = New System.Drawing.Point(294, 120)
        Me.AllItems.Name = "AllItems"
        Me.AllItems.Size = New System.Drawing.Size(69, 15)
        Me.AllItems.TabIndex = 29
        Me.AllItems.Text = "All Items"
        Me.AllItems.UseSelectable = True
        '
        'MetroLabel1
        '
        Me.MetroLabel1.AutoSize = True
        Me.MetroLabel1.Location = New System.Drawing.Point(90, 196)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(451, 19)
        Me.MetroLabel1.TabIndex = 30
        Me.MetroLabel1.Text = "Select if you want to import your items or all items. Then click Import Items."
        '
        'MyName
        '
        Me.MyName.AutoSize = True
        Me.MyName.Location = New System.Drawing.Point(384, 94)
        Me.MyName.Name = "MyName"
        Me.MyName.Size = New System.Drawing.Size(83, 19)
        Me.MyName.TabIndex = 31
        Me.MyName.Text = "Current User"
        '
        'NSImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.MyName)
        Me.Controls.Add(Me.MetroLabel1)
        Me.Controls.Add(Me.AllItems)
        Me.Controls.Add(Me.MyItems)
        Me.Controls.Add(Me.Import)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NSImport"
        Me.Text = "Import Records from NetSuite to SalesOutlook"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Import As MetroFramework.Controls.MetroLink
    Friend WithEvents MyItems As MetroFramework.Controls.MetroRadioButton
    Friend WithEvents AllItems As MetroFramework.Controls.MetroRadioButton
    Friend WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MyName As MetroFramework.Controls.MetroLabel
End Class
