<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip

    'The side panel: the collapse label on top; above the splitter the search box, the
    'record's name, e-mail, account, phones and address and the action icons; below it the
    'related-items tree.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LinkLabel3 = New System.Windows.Forms.LinkLabel()
        Me.Work = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Opp = New System.Windows.Forms.PictureBox()
        Me.Inquiry = New System.Windows.Forms.PictureBox()
        Me.Appt = New System.Windows.Forms.PictureBox()
        Me.Task = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Opp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Inquiry, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Appt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Task, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(300, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(13, 22)
        Me.ToolStripLabel1.Text = ">"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TextBox1, Me.Label7, Me.PictureBox2, Me.ComboBox1, Me.LinkLabel1, Me.Label2, Me.LinkLabel3, Me.Work, Me.Label3, Me.Label8, Me.Label4, Me.Label5, Me.Label6, Me.PictureBox8, Me.PictureBox3, Me.Opp, Me.Inquiry, Me.Appt, Me.Task, Me.PictureBox1})
        Me.SplitContainer1.Panel2.Controls.Add(Me.TreeView1)
        Me.SplitContainer1.Size = New System.Drawing.Size(300, 575)
        Me.SplitContainer1.SplitterDistance = 235
        Me.SplitContainer1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 8)
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.Text = "Search"
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(50, 5)
        Me.TextBox1.Size = New System.Drawing.Size(185, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(238, 8)
        Me.Label7.Size = New System.Drawing.Size(30, 13)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 2
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(272, 3)
        Me.PictureBox2.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabIndex = 3
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(50, 28)
        Me.ComboBox1.Size = New System.Drawing.Size(185, 21)
        Me.ComboBox1.Visible = False
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.TabIndex = 4
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(3, 56)
        Me.LinkLabel1.Size = New System.Drawing.Size(290, 16)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(3, 76)
        Me.Label2.Size = New System.Drawing.Size(290, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 6
        '
        'LinkLabel3
        '
        Me.LinkLabel3.Location = New System.Drawing.Point(3, 96)
        Me.LinkLabel3.Size = New System.Drawing.Size(290, 16)
        Me.LinkLabel3.Name = "LinkLabel3"
        Me.LinkLabel3.TabIndex = 7
        '
        'Work
        '
        Me.Work.Location = New System.Drawing.Point(3, 116)
        Me.Work.Size = New System.Drawing.Size(45, 16)
        Me.Work.Text = "Work"
        Me.Work.Name = "Work"
        Me.Work.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(50, 116)
        Me.Label3.Size = New System.Drawing.Size(243, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(3, 136)
        Me.Label8.Size = New System.Drawing.Size(45, 16)
        Me.Label8.Text = "Mobile"
        Me.Label8.Name = "Label8"
        Me.Label8.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(50, 136)
        Me.Label4.Size = New System.Drawing.Size(243, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(3, 156)
        Me.Label5.Size = New System.Drawing.Size(290, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 12
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(3, 176)
        Me.Label6.Size = New System.Drawing.Size(290, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 13
        '
        'PictureBox8
        '
        Me.PictureBox8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox8.Location = New System.Drawing.Point(3, 200)
        Me.PictureBox8.Size = New System.Drawing.Size(26, 26)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox8.Visible = False
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.TabIndex = 14
        '
        'PictureBox3
        '
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Location = New System.Drawing.Point(33, 200)
        Me.PictureBox3.Size = New System.Drawing.Size(26, 26)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.TabIndex = 15
        '
        'Opp
        '
        Me.Opp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Opp.Location = New System.Drawing.Point(63, 200)
        Me.Opp.Size = New System.Drawing.Size(26, 26)
        Me.Opp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Opp.Name = "Opp"
        Me.Opp.TabIndex = 16
        '
        'Inquiry
        '
        Me.Inquiry.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Inquiry.Location = New System.Drawing.Point(93, 200)
        Me.Inquiry.Size = New System.Drawing.Size(26, 26)
        Me.Inquiry.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Inquiry.Name = "Inquiry"
        Me.Inquiry.TabIndex = 17
        '
        'Appt
        '
        Me.Appt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Appt.Location = New System.Drawing.Point(123, 200)
        Me.Appt.Size = New System.Drawing.Size(26, 26)
        Me.Appt.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Appt.Name = "Appt"
        Me.Appt.TabIndex = 18
        '
        'Task
        '
        Me.Task.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Task.Location = New System.Drawing.Point(153, 200)
        Me.Task.Size = New System.Drawing.Size(26, 26)
        Me.Task.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Task.Name = "Task"
        Me.Task.TabIndex = 19
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(183, 200)
        Me.PictureBox1.Size = New System.Drawing.Size(26, 26)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabIndex = 20
        '
        'TreeView1
        '
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.TabIndex = 21
        '
        'MyUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "MyUserControl"
        Me.Size = New System.Drawing.Size(300, 600)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Opp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Inquiry, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Appt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Task, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
