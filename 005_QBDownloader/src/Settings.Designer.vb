<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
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
        Me.Estimate = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Invoice = New System.Windows.Forms.RadioButton()
        Me.SalesOrder = New System.Windows.Forms.RadioButton()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.aInvoice = New System.Windows.Forms.CheckBox()
        Me.aSalesOrder = New System.Windows.Forms.CheckBox()
        Me.aEstimate = New System.Windows.Forms.CheckBox()
        Me.aSalesReceipt = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RemoveAddr1 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Estimate
        '
        Me.Estimate.AutoSize = True
        Me.Estimate.Location = New System.Drawing.Point(212, 102)
        Me.Estimate.Name = "Estimate"
        Me.Estimate.Size = New System.Drawing.Size(75, 19)
        Me.Estimate.TabIndex = 27
        Me.Estimate.Text = "Estimates"
        Me.Estimate.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(212, 51)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(134, 15)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "Create Opportunities as:"
        '
        'Invoice
        '
        Me.Invoice.AutoSize = True
        Me.Invoice.Location = New System.Drawing.Point(212, 85)
        Me.Invoice.Name = "Invoice"
        Me.Invoice.Size = New System.Drawing.Size(68, 19)
        Me.Invoice.TabIndex = 25
        Me.Invoice.Text = "Invoices"
        Me.Invoice.UseVisualStyleBackColor = True
        '
        'SalesOrder
        '
        Me.SalesOrder.AutoSize = True
        Me.SalesOrder.Checked = True
        Me.SalesOrder.Location = New System.Drawing.Point(212, 69)
        Me.SalesOrder.Name = "SalesOrder"
        Me.SalesOrder.Size = New System.Drawing.Size(89, 19)
        Me.SalesOrder.TabIndex = 24
        Me.SalesOrder.TabStop = True
        Me.SalesOrder.Text = "Sales Orders"
        Me.SalesOrder.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(77, 183)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(94, 25)
        Me.Button4.TabIndex = 28
        Me.Button4.Text = "Save"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(186, 183)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(94, 25)
        Me.Button1.TabIndex = 29
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'aInvoice
        '
        Me.aInvoice.AutoSize = True
        Me.aInvoice.Checked = True
        Me.aInvoice.CheckState = System.Windows.Forms.CheckState.Checked
        Me.aInvoice.Location = New System.Drawing.Point(65, 70)
        Me.aInvoice.Name = "aInvoice"
        Me.aInvoice.Size = New System.Drawing.Size(64, 19)
        Me.aInvoice.TabIndex = 30
        Me.aInvoice.Text = "Invoice"
        Me.aInvoice.UseVisualStyleBackColor = True
        '
        'aSalesOrder
        '
        Me.aSalesOrder.AutoSize = True
        Me.aSalesOrder.Checked = True
        Me.aSalesOrder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.aSalesOrder.Location = New System.Drawing.Point(65, 95)
        Me.aSalesOrder.Name = "aSalesOrder"
        Me.aSalesOrder.Size = New System.Drawing.Size(85, 19)
        Me.aSalesOrder.TabIndex = 31
        Me.aSalesOrder.Text = "Sales Order"
        Me.aSalesOrder.UseVisualStyleBackColor = True
        '
        'aEstimate
        '
        Me.aEstimate.AutoSize = True
        Me.aEstimate.Checked = True
        Me.aEstimate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.aEstimate.Location = New System.Drawing.Point(65, 121)
        Me.aEstimate.Name = "aEstimate"
        Me.aEstimate.Size = New System.Drawing.Size(71, 19)
        Me.aEstimate.TabIndex = 32
        Me.aEstimate.Text = "Estimate"
        Me.aEstimate.UseVisualStyleBackColor = True
        '
        'aSalesReceipt
        '
        Me.aSalesReceipt.AutoSize = True
        Me.aSalesReceipt.Checked = True
        Me.aSalesReceipt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.aSalesReceipt.Location = New System.Drawing.Point(65, 147)
        Me.aSalesReceipt.Name = "aSalesReceipt"
        Me.aSalesReceipt.Size = New System.Drawing.Size(99, 19)
        Me.aSalesReceipt.TabIndex = 33
        Me.aSalesReceipt.Text = "Sales Receipts"
        Me.aSalesReceipt.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(65, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 15)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Process these items"
        '
        'RemoveAddr1
        '
        Me.RemoveAddr1.AutoSize = True
        Me.RemoveAddr1.Checked = True
        Me.RemoveAddr1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.RemoveAddr1.Location = New System.Drawing.Point(202, 147)
        Me.RemoveAddr1.Name = "RemoveAddr1"
        Me.RemoveAddr1.Size = New System.Drawing.Size(180, 19)
        Me.RemoveAddr1.TabIndex = 35
        Me.RemoveAddr1.Text = "Remove First Line Of Address"
        Me.RemoveAddr1.UseVisualStyleBackColor = True
        '
        'Settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 253)
        Me.Controls.Add(Me.RemoveAddr1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.aSalesReceipt)
        Me.Controls.Add(Me.aEstimate)
        Me.Controls.Add(Me.aSalesOrder)
        Me.Controls.Add(Me.aInvoice)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Estimate)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Invoice)
        Me.Controls.Add(Me.SalesOrder)
        Me.Name = "Settings"
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Estimate As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Invoice As System.Windows.Forms.RadioButton
    Friend WithEvents SalesOrder As System.Windows.Forms.RadioButton
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents aInvoice As System.Windows.Forms.CheckBox
    Friend WithEvents aSalesOrder As System.Windows.Forms.CheckBox
    Friend WithEvents aEstimate As System.Windows.Forms.CheckBox
    Friend WithEvents aSalesReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RemoveAddr1 As System.Windows.Forms.CheckBox
End Class
