Imports Microsoft.Office.Tools.Outlook
Imports System.Windows.Forms

<System.ComponentModel.ToolboxItem(False)>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ContactHistory
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (Me.components Is Nothing) Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ContactHistoryGrid = New System.Windows.Forms.DataGridView()
        Me.Column9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GetToken = New System.Windows.Forms.Button()
        Me.TokenText = New MetroFramework.Drawing.Html.HtmlLabel()
        Me.ConstantContactToken = New System.Windows.Forms.TextBox()
        Me.SaveToken = New System.Windows.Forms.Button()
        CType(Me.ContactHistoryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(45, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(213, 24)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Constant Contact History"
        '
        'ContactHistoryGrid
        '
        Me.ContactHistoryGrid.AllowUserToAddRows = False
        Me.ContactHistoryGrid.AllowUserToDeleteRows = False
        Me.ContactHistoryGrid.AllowUserToOrderColumns = True
        Me.ContactHistoryGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.ContactHistoryGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.ContactHistoryGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ContactHistoryGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column9, Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5, Me.Column6, Me.Column7, Me.Column8})
        Me.ContactHistoryGrid.Location = New System.Drawing.Point(49, 98)
        Me.ContactHistoryGrid.Name = "ContactHistoryGrid"
        Me.ContactHistoryGrid.ReadOnly = True
        Me.ContactHistoryGrid.Size = New System.Drawing.Size(781, 181)
        Me.ContactHistoryGrid.TabIndex = 8
        '
        'Column9
        '
        Me.Column9.HeaderText = "Date"
        Me.Column9.Name = "Column9"
        Me.Column9.ReadOnly = True
        Me.Column9.Width = 55
        '
        'Column1
        '
        Me.Column1.HeaderText = "Campaign"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 79
        '
        'Column2
        '
        Me.Column2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Column2.HeaderText = "Email"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 57
        '
        'Column3
        '
        Me.Column3.HeaderText = "Opens"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 63
        '
        'Column4
        '
        Me.Column4.HeaderText = "Clicks"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 60
        '
        'Column5
        '
        Me.Column5.HeaderText = "Forwards"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Width = 75
        '
        'Column6
        '
        Me.Column6.HeaderText = "Sends"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 62
        '
        'Column7
        '
        Me.Column7.HeaderText = "UnSubscribes"
        Me.Column7.Name = "Column7"
        Me.Column7.ReadOnly = True
        Me.Column7.Width = 98
        '
        'Column8
        '
        Me.Column8.HeaderText = "Bounces"
        Me.Column8.Name = "Column8"
        Me.Column8.ReadOnly = True
        Me.Column8.Width = 74
        '
        'GetToken
        '
        Me.GetToken.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.GetToken.Location = New System.Drawing.Point(90, 310)
        Me.GetToken.Name = "GetToken"
        Me.GetToken.Size = New System.Drawing.Size(108, 23)
        Me.GetToken.TabIndex = 10
        Me.GetToken.Text = "Get Access Token"
        Me.GetToken.UseVisualStyleBackColor = True
        Me.GetToken.Visible = False
        '
        'TokenText
        '
        Me.TokenText.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TokenText.AutoScroll = True
        Me.TokenText.AutoScrollMinSize = New System.Drawing.Size(197, 23)
        Me.TokenText.AutoSize = False
        Me.TokenText.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TokenText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TokenText.Location = New System.Drawing.Point(252, 285)
        Me.TokenText.Name = "TokenText"
        Me.TokenText.Size = New System.Drawing.Size(214, 23)
        Me.TokenText.TabIndex = 25
        Me.TokenText.Text = "Enter Constant Contact Access Token"
        Me.TokenText.Visible = False
        '
        'ConstantContactToken
        '
        Me.ConstantContactToken.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ConstantContactToken.Location = New System.Drawing.Point(252, 315)
        Me.ConstantContactToken.Name = "ConstantContactToken"
        Me.ConstantContactToken.Size = New System.Drawing.Size(276, 20)
        Me.ConstantContactToken.TabIndex = 26
        Me.ConstantContactToken.Visible = False
        '
        'SaveToken
        '
        Me.SaveToken.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.SaveToken.Location = New System.Drawing.Point(587, 310)
        Me.SaveToken.Name = "SaveToken"
        Me.SaveToken.Size = New System.Drawing.Size(52, 23)
        Me.SaveToken.TabIndex = 27
        Me.SaveToken.Text = "Save"
        Me.SaveToken.UseVisualStyleBackColor = True
        Me.SaveToken.Visible = False
        '
        'ContactHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.SaveToken)
        Me.Controls.Add(Me.ConstantContactToken)
        Me.Controls.Add(Me.TokenText)
        Me.Controls.Add(Me.GetToken)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ContactHistoryGrid)
        Me.Name = "ContactHistory"
        Me.Size = New System.Drawing.Size(894, 412)
        CType(Me.ContactHistoryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents ContactHistoryGrid As DataGridView
    Friend WithEvents Column9 As DataGridViewTextBoxColumn
    Friend WithEvents Column1 As DataGridViewTextBoxColumn
    Friend WithEvents Column2 As DataGridViewTextBoxColumn
    Friend WithEvents Column3 As DataGridViewTextBoxColumn
    Friend WithEvents Column4 As DataGridViewTextBoxColumn
    Friend WithEvents Column5 As DataGridViewTextBoxColumn
    Friend WithEvents Column6 As DataGridViewTextBoxColumn
    Friend WithEvents Column7 As DataGridViewTextBoxColumn
    Friend WithEvents Column8 As DataGridViewTextBoxColumn
    Friend WithEvents GetToken As Button
    Friend WithEvents TokenText As MetroFramework.Drawing.Html.HtmlLabel
    Friend WithEvents ConstantContactToken As TextBox
    Friend WithEvents SaveToken As Button
End Class
