Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Outlook

<System.ComponentModel.ToolboxItem(False)> _
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SalesOutlookTask
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    Public Sub New(ByVal formRegion As Outlook.FormRegion)
        MyBase.New(Globals.Factory, formRegion)
        Me.InitializeComponent()


    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Shared Sub InitializeManifest( _
              ByVal manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest, _
              ByVal factory As Microsoft.Office.Tools.Outlook.Factory)
        manifest.FormRegionName = "SalesOutlook Task"
        manifest.FormRegionType = Microsoft.Office.Tools.Outlook.FormRegionType.Adjoining

    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Account = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.AccountName = New System.Windows.Forms.TextBox()
        Me.ContactName = New System.Windows.Forms.TextBox()
        Me.Contact = New System.Windows.Forms.LinkLabel()
        Me.ContactButton = New System.Windows.Forms.Button()
        Me.OppName = New System.Windows.Forms.TextBox()
        Me.Opportunity = New System.Windows.Forms.LinkLabel()
        Me.OppButton = New System.Windows.Forms.Button()
        Me.InquiryName = New System.Windows.Forms.TextBox()
        Me.Inquiry = New System.Windows.Forms.LinkLabel()
        Me.InquiryButton = New System.Windows.Forms.Button()
        Me.FollowUpTask = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Account
        '
        Me.Account.Location = New System.Drawing.Point(69, -1)
        Me.Account.Name = "Account"
        Me.Account.Size = New System.Drawing.Size(52, 22)
        Me.Account.TabIndex = 0
        Me.Account.Text = "Select"
        Me.Account.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 4)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(47, 13)
        Me.LinkLabel1.TabIndex = 1
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Account"
        '
        'AccountName
        '
        Me.AccountName.Enabled = False
        Me.AccountName.Location = New System.Drawing.Point(127, 1)
        Me.AccountName.Name = "AccountName"
        Me.AccountName.Size = New System.Drawing.Size(249, 20)
        Me.AccountName.TabIndex = 2
        '
        'ContactName
        '
        Me.ContactName.Enabled = False
        Me.ContactName.Location = New System.Drawing.Point(127, 27)
        Me.ContactName.Name = "ContactName"
        Me.ContactName.Size = New System.Drawing.Size(249, 20)
        Me.ContactName.TabIndex = 5
        '
        'Contact
        '
        Me.Contact.AutoSize = True
        Me.Contact.Location = New System.Drawing.Point(3, 31)
        Me.Contact.Name = "Contact"
        Me.Contact.Size = New System.Drawing.Size(44, 13)
        Me.Contact.TabIndex = 4
        Me.Contact.TabStop = True
        Me.Contact.Text = "Contact"
        '
        'ContactButton
        '
        Me.ContactButton.Location = New System.Drawing.Point(69, 27)
        Me.ContactButton.Name = "ContactButton"
        Me.ContactButton.Size = New System.Drawing.Size(52, 21)
        Me.ContactButton.TabIndex = 3
        Me.ContactButton.Text = "Select"
        Me.ContactButton.UseVisualStyleBackColor = True
        '
        'OppName
        '
        Me.OppName.Enabled = False
        Me.OppName.Location = New System.Drawing.Point(128, 53)
        Me.OppName.Name = "OppName"
        Me.OppName.Size = New System.Drawing.Size(249, 20)
        Me.OppName.TabIndex = 8
        '
        'Opportunity
        '
        Me.Opportunity.AutoSize = True
        Me.Opportunity.Location = New System.Drawing.Point(3, 60)
        Me.Opportunity.Name = "Opportunity"
        Me.Opportunity.Size = New System.Drawing.Size(61, 13)
        Me.Opportunity.TabIndex = 7
        Me.Opportunity.TabStop = True
        Me.Opportunity.Text = "Opportunity"
        '
        'OppButton
        '
        Me.OppButton.Location = New System.Drawing.Point(70, 54)
        Me.OppButton.Name = "OppButton"
        Me.OppButton.Size = New System.Drawing.Size(52, 20)
        Me.OppButton.TabIndex = 6
        Me.OppButton.Text = "Select"
        Me.OppButton.UseVisualStyleBackColor = True
        '
        'InquiryName
        '
        Me.InquiryName.Enabled = False
        Me.InquiryName.Location = New System.Drawing.Point(128, 79)
        Me.InquiryName.Name = "InquiryName"
        Me.InquiryName.Size = New System.Drawing.Size(249, 20)
        Me.InquiryName.TabIndex = 11
        '
        'Inquiry
        '
        Me.Inquiry.AutoSize = True
        Me.Inquiry.Location = New System.Drawing.Point(3, 84)
        Me.Inquiry.Name = "Inquiry"
        Me.Inquiry.Size = New System.Drawing.Size(38, 13)
        Me.Inquiry.TabIndex = 10
        Me.Inquiry.TabStop = True
        Me.Inquiry.Text = "Inquiry"
        '
        'InquiryButton
        '
        Me.InquiryButton.Location = New System.Drawing.Point(69, 80)
        Me.InquiryButton.Name = "InquiryButton"
        Me.InquiryButton.Size = New System.Drawing.Size(52, 20)
        Me.InquiryButton.TabIndex = 9
        Me.InquiryButton.Text = "Select"
        Me.InquiryButton.UseVisualStyleBackColor = True
        '
        'FollowUpTask
        '
        Me.FollowUpTask.Location = New System.Drawing.Point(402, 8)
        Me.FollowUpTask.Name = "FollowUpTask"
        Me.FollowUpTask.Size = New System.Drawing.Size(172, 31)
        Me.FollowUpTask.TabIndex = 12
        Me.FollowUpTask.Text = "Create a Follow up task"
        Me.FollowUpTask.UseVisualStyleBackColor = True
        '
        'SalesOutlookTask
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FollowUpTask)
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
        Me.Name = "SalesOutlookTask"
        Me.Size = New System.Drawing.Size(609, 104)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    <Microsoft.Office.Tools.Outlook.FormRegionMessageClass(Microsoft.Office.Tools.Outlook.FormRegionMessageClassAttribute.Task), _
      Microsoft.Office.Tools.Outlook.FormRegionName("SalesOutlook Ribbon.SalesOutlookTask")> _
    Partial Public Class SalesOutlookTaskFactory
        Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            Me._Manifest = Globals.Factory.CreateFormRegionManifest()
            SalesOutlookTask.InitializeManifest(Me._Manifest, Globals.Factory)
        End Sub

        Public ReadOnly Property Manifest() As Microsoft.Office.Tools.Outlook.FormRegionManifest Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Manifest
            Get
                Return Me._Manifest
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function CreateFormRegion(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion) As Microsoft.Office.Tools.Outlook.IFormRegion Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.CreateFormRegion
            Dim form As SalesOutlookTask = New SalesOutlookTask(formRegion)
            form.Factory = Me
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function GetFormRegionStorage(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Byte() Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.GetFormRegionStorage
            Throw New System.NotSupportedException()
        End Function

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Function IsDisplayedForItem(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Boolean Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.IsDisplayedForItem
            Dim cancelArgs As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs = Globals.Factory.CreateFormRegionInitializingEventArgs(outlookItem, formRegionMode, formRegionSize, False)
            cancelArgs.Cancel = False
            RaiseEvent FormRegionInitializing(Me, cancelArgs)
            Return Not cancelArgs.Cancel
        End Function

        Public ReadOnly Property Kind() As Microsoft.Office.Tools.Outlook.FormRegionKindConstants Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Kind
            Get
                Return Microsoft.Office.Tools.Outlook.FormRegionKindConstants.WindowsForms
            End Get
        End Property
    End Class
End Class
