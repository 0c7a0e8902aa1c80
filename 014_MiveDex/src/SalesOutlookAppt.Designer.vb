<Global.System.ComponentModel.ToolboxItemAttribute(False),Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SalesOutlookAppt
Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    Public Sub New(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion)
        MyBase.New(Globals.Factory,  formRegion)
        Me.InitializeComponent
    End Sub

    ' The Component Designer requires this Sub.
    ' Add any initialization after the InitializeComponent() call.

    Private components As System.ComponentModel.IContainer

    ' Disposes the instance of the form region.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As System.Boolean)
        If (disposing AndAlso (Not (Me.components) Is Nothing)) Then
            Me.components.Dispose
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by Windows Forms Designer
    'It can be modified using Windows Forms Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.FollowUpAppt = New System.Windows.Forms.Button()
        Me.InquiryName = New System.Windows.Forms.TextBox()
        Me.Inquiry = New System.Windows.Forms.LinkLabel()
        Me.InquiryButton = New System.Windows.Forms.Button()
        Me.OppName = New System.Windows.Forms.TextBox()
        Me.Opportunity = New System.Windows.Forms.LinkLabel()
        Me.OppButton = New System.Windows.Forms.Button()
        Me.ContactName = New System.Windows.Forms.TextBox()
        Me.Contact = New System.Windows.Forms.LinkLabel()
        Me.ContactButton = New System.Windows.Forms.Button()
        Me.AccountName = New System.Windows.Forms.TextBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Account = New System.Windows.Forms.Button()
        Me.InviteContact = New System.Windows.Forms.Button()
        Me.ContactCreate = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout
        '
        'FollowUpAppt
        '
        Me.FollowUpAppt.Location = New System.Drawing.Point(448, 7)
        Me.FollowUpAppt.Name = "FollowUpAppt"
        Me.FollowUpAppt.Size = New System.Drawing.Size(172, 31)
        Me.FollowUpAppt.TabIndex = 25
        Me.FollowUpAppt.Text = "Create a Follow up appointment"
        Me.FollowUpAppt.UseVisualStyleBackColor = true
        '
        'InquiryName
        '
        Me.InquiryName.Enabled = false
        Me.InquiryName.Location = New System.Drawing.Point(158, 78)
        Me.InquiryName.Name = "InquiryName"
        Me.InquiryName.Size = New System.Drawing.Size(249, 20)
        Me.InquiryName.TabIndex = 24
        '
        'Inquiry
        '
        Me.Inquiry.AutoSize = true
        Me.Inquiry.Location = New System.Drawing.Point(34, 78)
        Me.Inquiry.Name = "Inquiry"
        Me.Inquiry.Size = New System.Drawing.Size(38, 13)
        Me.Inquiry.TabIndex = 23
        Me.Inquiry.TabStop = true
        Me.Inquiry.Text = "Inquiry"
        '
        'InquiryButton
        '
        Me.InquiryButton.Location = New System.Drawing.Point(100, 76)
        Me.InquiryButton.Name = "InquiryButton"
        Me.InquiryButton.Size = New System.Drawing.Size(52, 22)
        Me.InquiryButton.TabIndex = 22
        Me.InquiryButton.Text = "Select"
        Me.InquiryButton.UseVisualStyleBackColor = true
        '
        'OppName
        '
        Me.OppName.Enabled = false
        Me.OppName.Location = New System.Drawing.Point(158, 52)
        Me.OppName.Name = "OppName"
        Me.OppName.Size = New System.Drawing.Size(249, 20)
        Me.OppName.TabIndex = 21
        '
        'Opportunity
        '
        Me.Opportunity.AutoSize = true
        Me.Opportunity.Location = New System.Drawing.Point(33, 54)
        Me.Opportunity.Name = "Opportunity"
        Me.Opportunity.Size = New System.Drawing.Size(61, 13)
        Me.Opportunity.TabIndex = 20
        Me.Opportunity.TabStop = true
        Me.Opportunity.Text = "Opportunity"
        '
        'OppButton
        '
        Me.OppButton.Location = New System.Drawing.Point(100, 49)
        Me.OppButton.Name = "OppButton"
        Me.OppButton.Size = New System.Drawing.Size(52, 22)
        Me.OppButton.TabIndex = 19
        Me.OppButton.Text = "Select"
        Me.OppButton.UseVisualStyleBackColor = true
        '
        'ContactName
        '
        Me.ContactName.Enabled = false
        Me.ContactName.Location = New System.Drawing.Point(158, 29)
        Me.ContactName.Name = "ContactName"
        Me.ContactName.Size = New System.Drawing.Size(249, 20)
        Me.ContactName.TabIndex = 18
        '
        'Contact
        '
        Me.Contact.AutoSize = true
        Me.Contact.Location = New System.Drawing.Point(33, 32)
        Me.Contact.Name = "Contact"
        Me.Contact.Size = New System.Drawing.Size(44, 13)
        Me.Contact.TabIndex = 17
        Me.Contact.TabStop = true
        Me.Contact.Text = "Contact"
        '
        'ContactButton
        '
        Me.ContactButton.Location = New System.Drawing.Point(100, 25)
        Me.ContactButton.Name = "ContactButton"
        Me.ContactButton.Size = New System.Drawing.Size(52, 20)
        Me.ContactButton.TabIndex = 16
        Me.ContactButton.Text = "Select"
        Me.ContactButton.UseVisualStyleBackColor = true
        '
        'AccountName
        '
        Me.AccountName.Enabled = false
        Me.AccountName.Location = New System.Drawing.Point(158, 3)
        Me.AccountName.Name = "AccountName"
        Me.AccountName.Size = New System.Drawing.Size(249, 20)
        Me.AccountName.TabIndex = 15
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = true
        Me.LinkLabel1.Location = New System.Drawing.Point(34, 10)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(47, 13)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = true
        Me.LinkLabel1.Text = "Account"
        '
        'Account
        '
        Me.Account.Location = New System.Drawing.Point(100, 1)
        Me.Account.Name = "Account"
        Me.Account.Size = New System.Drawing.Size(52, 22)
        Me.Account.TabIndex = 13
        Me.Account.Text = "Select"
        Me.Account.UseVisualStyleBackColor = true
        '
        'InviteContact
        '
        Me.InviteContact.Location = New System.Drawing.Point(448, 40)
        Me.InviteContact.Name = "InviteContact"
        Me.InviteContact.Size = New System.Drawing.Size(172, 31)
        Me.InviteContact.TabIndex = 26
        Me.InviteContact.Text = "Invite Contact"
        Me.InviteContact.UseVisualStyleBackColor = true
        '
        'ContactCreate
        '
        Me.ContactCreate.Location = New System.Drawing.Point(448, 75)
        Me.ContactCreate.Name = "ContactCreate"
        Me.ContactCreate.Size = New System.Drawing.Size(172, 31)
        Me.ContactCreate.TabIndex = 27
        Me.ContactCreate.Text = "Create Contact"
        Me.ContactCreate.UseVisualStyleBackColor = true
        Me.ContactCreate.Visible = false
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'SalesOutlookAppt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ContactCreate)
        Me.Controls.Add(Me.InviteContact)
        Me.Controls.Add(Me.FollowUpAppt)
        Me.Controls.Add(Me.InquiryName)
        Me.Controls.Add(Me.Inquiry)
        Me.Controls.Add(Me.InquiryButton)
        Me.Controls.Add(Me.OppName)
        Me.Controls.Add(Me.Opportunity)
        Me.Controls.Add(Me.OppButton)
        Me.Controls.Add(Me.ContactName)
        Me.Controls.Add(Me.Contact)
        Me.Controls.Add(Me.ContactButton)
        Me.Controls.Add(Me.AccountName)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.Account)
        Me.Name = "SalesOutlookAppt"
        Me.Size = New System.Drawing.Size(677, 106)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents FollowUpAppt As Global.System.Windows.Forms.Button
    Friend WithEvents InquiryName As Global.System.Windows.Forms.TextBox
    Friend WithEvents Inquiry As Global.System.Windows.Forms.LinkLabel
    Friend WithEvents InquiryButton As Global.System.Windows.Forms.Button
    Friend WithEvents OppName As Global.System.Windows.Forms.TextBox
    Friend WithEvents Opportunity As Global.System.Windows.Forms.LinkLabel
    Friend WithEvents OppButton As Global.System.Windows.Forms.Button
    Friend WithEvents ContactName As Global.System.Windows.Forms.TextBox
    Friend WithEvents Contact As Global.System.Windows.Forms.LinkLabel
    Friend WithEvents ContactButton As Global.System.Windows.Forms.Button
    Friend WithEvents AccountName As Global.System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel1 As Global.System.Windows.Forms.LinkLabel
    Friend WithEvents Account As Global.System.Windows.Forms.Button
    Friend WithEvents InviteContact As Global.System.Windows.Forms.Button
    Friend WithEvents ContactCreate As Global.System.Windows.Forms.Button
    Friend WithEvents Timer1 As Global.System.Windows.Forms.Timer

End Class
