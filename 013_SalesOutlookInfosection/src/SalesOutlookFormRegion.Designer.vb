<System.ComponentModel.ToolboxItem(False)>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class SalesOutlookFormRegion
    Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

    Public Sub New(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion)
        MyBase.New(Globals.Factory, formRegion)
        Me.InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Shared Sub InitializeManifest(ByVal manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest, ByVal factory As Microsoft.Office.Tools.Outlook.Factory)
        manifest.FormRegionName = "SalesOutlook"
        manifest.FormRegionType = Microsoft.Office.Tools.Outlook.FormRegionType.Adjoining
    End Sub

    'The info section below the mail: the sender's contact and account (the hidden labels hold
    'their IDs), the buttons that make records from the mail, and the related-items tree.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CurrentAID = New System.Windows.Forms.Label()
        Me.CurrentCID = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.Button()
        Me.Note = New System.Windows.Forms.Button()
        Me.Opp = New System.Windows.Forms.Button()
        Me.Inquiry = New System.Windows.Forms.Button()
        Me.Task = New System.Windows.Forms.Button()
        Me.Appt = New System.Windows.Forms.Button()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(3, 6)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(60, 16)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Contact:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(66, 6)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(250, 16)
        Me.LinkLabel1.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(3, 26)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 16)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Account:"
        '
        'LinkLabel3
        '
        Me.LinkLabel3.Location = New System.Drawing.Point(66, 26)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.Size = New System.Drawing.Size(250, 16)
        Me.LinkLabel3.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(66, 46)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(250, 16)
        Me.Label6.TabIndex = 4
        '
        'CurrentAID
        '
        Me.CurrentAID.Location = New System.Drawing.Point(3, 46)
        Me.CurrentAID.Name = "CurrentAID"
        Me.CurrentAID.Size = New System.Drawing.Size(10, 10)
        Me.CurrentAID.TabIndex = 5
        Me.CurrentAID.Visible = False
        '
        'CurrentCID
        '
        Me.CurrentCID.Location = New System.Drawing.Point(14, 46)
        Me.CurrentCID.Name = "CurrentCID"
        Me.CurrentCID.Size = New System.Drawing.Size(10, 10)
        Me.CurrentCID.TabIndex = 6
        Me.CurrentCID.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(3, 70)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(90, 24)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.Text = "New Contact"
        '
        'Note
        '
        Me.Note.Location = New System.Drawing.Point(96, 70)
        Me.Note.Name = "Note"
        Me.Note.Size = New System.Drawing.Size(70, 24)
        Me.Note.TabIndex = 8
        Me.Note.Text = "Note"
        '
        'Opp
        '
        Me.Opp.Location = New System.Drawing.Point(169, 70)
        Me.Opp.Name = "Opp"
        Me.Opp.Size = New System.Drawing.Size(90, 24)
        Me.Opp.TabIndex = 9
        Me.Opp.Text = "Opportunity"
        '
        'Inquiry
        '
        Me.Inquiry.Location = New System.Drawing.Point(3, 98)
        Me.Inquiry.Name = "Inquiry"
        Me.Inquiry.Size = New System.Drawing.Size(90, 24)
        Me.Inquiry.TabIndex = 10
        Me.Inquiry.Text = "Inquiry"
        '
        'Task
        '
        Me.Task.Location = New System.Drawing.Point(96, 98)
        Me.Task.Name = "Task"
        Me.Task.Size = New System.Drawing.Size(70, 24)
        Me.Task.TabIndex = 11
        Me.Task.Text = "Task"
        '
        'Appt
        '
        Me.Appt.Location = New System.Drawing.Point(169, 98)
        Me.Appt.Name = "Appt"
        Me.Appt.Size = New System.Drawing.Size(90, 24)
        Me.Appt.TabIndex = 12
        Me.Appt.Text = "Appointment"
        '
        'TreeView1
        '
        Me.TreeView1.Location = New System.Drawing.Point(325, 3)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(270, 124)
        Me.TreeView1.TabIndex = 13
        Me.TreeView1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        '
        'SalesOutlookFormRegion
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label10, Me.LinkLabel1, Me.Label11, Me.LinkLabel3, Me.Label6, Me.CurrentAID, Me.CurrentCID, Me.PictureBox1, Me.Note, Me.Opp, Me.Inquiry, Me.Task, Me.Appt, Me.TreeView1})
        Me.Name = "SalesOutlookFormRegion"
        Me.Size = New System.Drawing.Size(600, 130)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CurrentAID As System.Windows.Forms.Label
    Friend WithEvents CurrentCID As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.Button
    Friend WithEvents Note As System.Windows.Forms.Button
    Friend WithEvents Opp As System.Windows.Forms.Button
    Friend WithEvents Inquiry As System.Windows.Forms.Button
    Friend WithEvents Task As System.Windows.Forms.Button
    Friend WithEvents Appt As System.Windows.Forms.Button
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView

    Partial Public Class SalesOutlookFormRegionFactory
        Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory

        Private ReadOnly _Manifest As Microsoft.Office.Tools.Outlook.FormRegionManifest

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Function CreateFormRegion(ByVal formRegion As Microsoft.Office.Interop.Outlook.FormRegion) As Microsoft.Office.Tools.Outlook.IFormRegion Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.CreateFormRegion
            Dim form As New SalesOutlookFormRegion(formRegion)
            form.Factory = Me
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Function GetFormRegionStorage(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Byte() Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.GetFormRegionStorage
            Throw New System.NotSupportedException()
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Function IsDisplayedForItem(ByVal outlookItem As Object, ByVal formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, ByVal formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize) As Boolean Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.IsDisplayedForItem
            Dim cancelArgs As Microsoft.Office.Tools.Outlook.FormRegionInitializingEventArgs = Globals.Factory.CreateFormRegionInitializingEventArgs(outlookItem, formRegionMode, formRegionSize, False)
            cancelArgs.Cancel = False
            RaiseEvent FormRegionInitializing(Me, cancelArgs)
            Return Not cancelArgs.Cancel
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public ReadOnly Property Kind As Microsoft.Office.Tools.Outlook.FormRegionKindConstants Implements Microsoft.Office.Tools.Outlook.IFormRegionFactory.Kind
            Get
                Return Microsoft.Office.Tools.Outlook.FormRegionKindConstants.WindowsForms
            End Get
        End Property
    End Class
End Class
