<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EmailBlast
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EmailBlast))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.CBEMAIL = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbFN = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CBLN = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CBCOMPANY = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.MyTIme = New System.Windows.Forms.DateTimePicker()
        Me.MyDate = New System.Windows.Forms.DateTimePicker()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(48, 145)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(572, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Default is  A column as first name, B column as LastName, C column as Email Addres" & _
    "s and D column as Company Name"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(243, 261)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(87, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Create Emails from Template"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(365, 260)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(134, 195)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(444, 21)
        Me.ComboBox1.TabIndex = 15
        '
        'CBEMAIL
        '
        Me.CBEMAIL.FormattingEnabled = True
        Me.CBEMAIL.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Me.CBEMAIL.Location = New System.Drawing.Point(455, 81)
        Me.CBEMAIL.Name = "CBEMAIL"
        Me.CBEMAIL.Size = New System.Drawing.Size(34, 21)
        Me.CBEMAIL.TabIndex = 16
        Me.CBEMAIL.Text = "C"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(329, 84)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Email Address Column"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(157, 84)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "First Name Column"
        '
        'cbFN
        '
        Me.cbFN.FormattingEnabled = True
        Me.cbFN.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Me.cbFN.Location = New System.Drawing.Point(274, 81)
        Me.cbFN.Name = "cbFN"
        Me.cbFN.Size = New System.Drawing.Size(34, 21)
        Me.cbFN.TabIndex = 18
        Me.cbFN.Text = "A"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(156, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Last Name Column"
        '
        'CBLN
        '
        Me.CBLN.FormattingEnabled = True
        Me.CBLN.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Me.CBLN.Location = New System.Drawing.Point(274, 108)
        Me.CBLN.Name = "CBLN"
        Me.CBLN.Size = New System.Drawing.Size(34, 21)
        Me.CBLN.TabIndex = 20
        Me.CBLN.Text = "B"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(329, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(120, 13)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Company Name Column"
        '
        'CBCOMPANY
        '
        Me.CBCOMPANY.FormattingEnabled = True
        Me.CBCOMPANY.Items.AddRange(New Object() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Me.CBCOMPANY.Location = New System.Drawing.Point(455, 111)
        Me.CBCOMPANY.Name = "CBCOMPANY"
        Me.CBCOMPANY.Size = New System.Drawing.Size(34, 21)
        Me.CBCOMPANY.TabIndex = 22
        Me.CBCOMPANY.Text = "D"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(230, 35)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(210, 13)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Select the columns where the data resides."
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(202, 171)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(272, 21)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Please select an email template from the list below.  "
        '
        'MyTIme
        '
        Me.MyTIme.AllowDrop = True
        Me.MyTIme.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.MyTIme.Location = New System.Drawing.Point(352, 222)
        Me.MyTIme.Name = "MyTIme"
        Me.MyTIme.ShowUpDown = True
        Me.MyTIme.Size = New System.Drawing.Size(88, 20)
        Me.MyTIme.TabIndex = 28
        '
        'MyDate
        '
        Me.MyDate.AllowDrop = True
        Me.MyDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.MyDate.Location = New System.Drawing.Point(259, 222)
        Me.MyDate.Name = "MyDate"
        Me.MyDate.Size = New System.Drawing.Size(88, 20)
        Me.MyDate.TabIndex = 27
        '
        'EmailBlast
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(704, 295)
        Me.Controls.Add(Me.MyTIme)
        Me.Controls.Add(Me.MyDate)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CBCOMPANY)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CBLN)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cbFN)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CBEMAIL)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EmailBlast"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Create Emails from Template"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CBEMAIL As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbFN As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CBLN As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CBCOMPANY As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents MyTIme As System.Windows.Forms.DateTimePicker
    Friend WithEvents MyDate As System.Windows.Forms.DateTimePicker
End Class
