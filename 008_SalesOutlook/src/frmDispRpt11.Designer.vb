<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDispRpt11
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
        Me.CrystalReportViewer1 = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
        Me.mAccountID = New System.Windows.Forms.Label()
        Me.mContactID = New System.Windows.Forms.Label()
        Me.mOppID = New System.Windows.Forms.Label()
        Me.mCSID = New System.Windows.Forms.Label()
        Me.mMessageClass = New System.Windows.Forms.Label()
        Me.mPostToFolder = New System.Windows.Forms.Label()
        Me.mReportName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CrystalReportViewer1
        '
        Me.CrystalReportViewer1.ActiveViewIndex = -1
        Me.CrystalReportViewer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CrystalReportViewer1.Cursor = System.Windows.Forms.Cursors.Default
        Me.CrystalReportViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CrystalReportViewer1.Location = New System.Drawing.Point(0, 0)
        Me.CrystalReportViewer1.Name = "CrystalReportViewer1"
        Me.CrystalReportViewer1.ShowLogo = False
        Me.CrystalReportViewer1.Size = New System.Drawing.Size(1185, 947)
        Me.CrystalReportViewer1.TabIndex = 0
        Me.CrystalReportViewer1.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
        '
        'mAccountID
        '
        Me.mAccountID.AutoSize = True
        Me.mAccountID.Location = New System.Drawing.Point(917, 329)
        Me.mAccountID.Name = "mAccountID"
        Me.mAccountID.Size = New System.Drawing.Size(66, 13)
        Me.mAccountID.TabIndex = 1
        Me.mAccountID.Text = "mAccountID"
        Me.mAccountID.Visible = False
        '
        'mContactID
        '
        Me.mContactID.AutoSize = True
        Me.mContactID.Location = New System.Drawing.Point(917, 366)
        Me.mContactID.Name = "mContactID"
        Me.mContactID.Size = New System.Drawing.Size(63, 13)
        Me.mContactID.TabIndex = 2
        Me.mContactID.Text = "mContactID"
        Me.mContactID.Visible = False
        '
        'mOppID
        '
        Me.mOppID.AutoSize = True
        Me.mOppID.Location = New System.Drawing.Point(917, 402)
        Me.mOppID.Name = "mOppID"
        Me.mOppID.Size = New System.Drawing.Size(46, 13)
        Me.mOppID.TabIndex = 3
        Me.mOppID.Text = "mOppID"
        Me.mOppID.Visible = False
        '
        'mCSID
        '
        Me.mCSID.AutoSize = True
        Me.mCSID.Location = New System.Drawing.Point(924, 448)
        Me.mCSID.Name = "mCSID"
        Me.mCSID.Size = New System.Drawing.Size(40, 13)
        Me.mCSID.TabIndex = 4
        Me.mCSID.Text = "mCSID"
        Me.mCSID.Visible = False
        '
        'mMessageClass
        '
        Me.mMessageClass.AutoSize = True
        Me.mMessageClass.Location = New System.Drawing.Point(925, 504)
        Me.mMessageClass.Name = "mMessageClass"
        Me.mMessageClass.Size = New System.Drawing.Size(83, 13)
        Me.mMessageClass.TabIndex = 5
        Me.mMessageClass.Text = "mMessageClass"
        Me.mMessageClass.Visible = False
        '
        'mPostToFolder
        '
        Me.mPostToFolder.AutoSize = True
        Me.mPostToFolder.Location = New System.Drawing.Point(924, 542)
        Me.mPostToFolder.Name = "mPostToFolder"
        Me.mPostToFolder.Size = New System.Drawing.Size(78, 13)
        Me.mPostToFolder.TabIndex = 6
        Me.mPostToFolder.Text = "mPostToFolder"
        Me.mPostToFolder.Visible = False
        '
        'mReportName
        '
        Me.mReportName.AutoSize = True
        Me.mReportName.Location = New System.Drawing.Point(917, 617)
        Me.mReportName.Name = "mReportName"
        Me.mReportName.Size = New System.Drawing.Size(75, 13)
        Me.mReportName.TabIndex = 7
        Me.mReportName.Text = "mReportName"
        Me.mReportName.Visible = False
        '
        'frmDispRpt11
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1185, 947)
        Me.Controls.Add(Me.mReportName)
        Me.Controls.Add(Me.mPostToFolder)
        Me.Controls.Add(Me.mMessageClass)
        Me.Controls.Add(Me.mCSID)
        Me.Controls.Add(Me.mOppID)
        Me.Controls.Add(Me.mContactID)
        Me.Controls.Add(Me.mAccountID)
        Me.Controls.Add(Me.CrystalReportViewer1)
        Me.Name = "frmDispRpt11"
        Me.Text = "SalesOutlook Report"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CrystalReportViewer1 As CrystalDecisions.Windows.Forms.CrystalReportViewer
    Friend WithEvents mAccountID As System.Windows.Forms.Label
    Friend WithEvents mContactID As System.Windows.Forms.Label
    Friend WithEvents mOppID As System.Windows.Forms.Label
    Friend WithEvents mCSID As System.Windows.Forms.Label
    Friend WithEvents mMessageClass As System.Windows.Forms.Label
    Friend WithEvents mPostToFolder As System.Windows.Forms.Label
    Friend WithEvents mReportName As System.Windows.Forms.Label
End Class
