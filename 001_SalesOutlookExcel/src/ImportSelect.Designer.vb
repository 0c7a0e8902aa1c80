<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportSelect))
        Me.cb2 = New System.Windows.Forms.ComboBox()
        Me.cb1 = New System.Windows.Forms.ComboBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.cb4 = New System.Windows.Forms.ComboBox()
        Me.cb3 = New System.Windows.Forms.ComboBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.cb8 = New System.Windows.Forms.ComboBox()
        Me.cb7 = New System.Windows.Forms.ComboBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.cb6 = New System.Windows.Forms.ComboBox()
        Me.cb5 = New System.Windows.Forms.ComboBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.cb16 = New System.Windows.Forms.ComboBox()
        Me.cb15 = New System.Windows.Forms.ComboBox()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.cb14 = New System.Windows.Forms.ComboBox()
        Me.cb13 = New System.Windows.Forms.ComboBox()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.cb12 = New System.Windows.Forms.ComboBox()
        Me.cb11 = New System.Windows.Forms.ComboBox()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.cb10 = New System.Windows.Forms.ComboBox()
        Me.cb9 = New System.Windows.Forms.ComboBox()
        Me.TextBox15 = New System.Windows.Forms.TextBox()
        Me.TextBox16 = New System.Windows.Forms.TextBox()
        Me.cb30 = New System.Windows.Forms.ComboBox()
        Me.cb29 = New System.Windows.Forms.ComboBox()
        Me.TextBox19 = New System.Windows.Forms.TextBox()
        Me.TextBox20 = New System.Windows.Forms.TextBox()
        Me.cb28 = New System.Windows.Forms.ComboBox()
        Me.cb27 = New System.Windows.Forms.ComboBox()
        Me.TextBox21 = New System.Windows.Forms.TextBox()
        Me.TextBox22 = New System.Windows.Forms.TextBox()
        Me.cb26 = New System.Windows.Forms.ComboBox()
        Me.cb25 = New System.Windows.Forms.ComboBox()
        Me.TextBox23 = New System.Windows.Forms.TextBox()
        Me.TextBox24 = New System.Windows.Forms.TextBox()
        Me.cb24 = New System.Windows.Forms.ComboBox()
        Me.cb23 = New System.Windows.Forms.ComboBox()
        Me.TextBox25 = New System.Windows.Forms.TextBox()
        Me.TextBox26 = New System.Windows.Forms.TextBox()
        Me.cb22 = New System.Windows.Forms.ComboBox()
        Me.cb21 = New System.Windows.Forms.ComboBox()
        Me.TextBox27 = New System.Windows.Forms.TextBox()
        Me.TextBox28 = New System.Windows.Forms.TextBox()
        Me.cb20 = New System.Windows.Forms.ComboBox()
        Me.cb19 = New System.Windows.Forms.ComboBox()
        Me.TextBox29 = New System.Windows.Forms.TextBox()
        Me.TextBox30 = New System.Windows.Forms.TextBox()
        Me.cb18 = New System.Windows.Forms.ComboBox()
        Me.cb17 = New System.Windows.Forms.ComboBox()
        Me.TextBox31 = New System.Windows.Forms.TextBox()
        Me.TextBox32 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cb31 = New System.Windows.Forms.ComboBox()
        Me.TextBox17 = New System.Windows.Forms.TextBox()
        Me.cb32 = New System.Windows.Forms.ComboBox()
        Me.TextBox18 = New System.Windows.Forms.TextBox()
        Me.cb33 = New System.Windows.Forms.ComboBox()
        Me.TextBox33 = New System.Windows.Forms.TextBox()
        Me.cb34 = New System.Windows.Forms.ComboBox()
        Me.TextBox34 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'cb2
        '
        Me.cb2.FormattingEnabled = True
        Me.cb2.Location = New System.Drawing.Point(317, 61)
        Me.cb2.Name = "cb2"
        Me.cb2.Size = New System.Drawing.Size(237, 21)
        Me.cb2.TabIndex = 2
        '
        'cb1
        '
        Me.cb1.FormattingEnabled = True
        Me.cb1.Location = New System.Drawing.Point(317, 36)
        Me.cb1.Name = "cb1"
        Me.cb1.Size = New System.Drawing.Size(237, 21)
        Me.cb1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(466, 492)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Import"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(567, 491)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 4
        Me.Button2.Text = "Close"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(79, 61)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(232, 20)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Text = "Last Name"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(79, 36)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(232, 20)
        Me.TextBox2.TabIndex = 4
        Me.TextBox2.Text = "First Name"
        '
        'cb4
        '
        Me.cb4.FormattingEnabled = True
        Me.cb4.Location = New System.Drawing.Point(317, 112)
        Me.cb4.Name = "cb4"
        Me.cb4.Size = New System.Drawing.Size(237, 21)
        Me.cb4.TabIndex = 6
        '
        'cb3
        '
        Me.cb3.FormattingEnabled = True
        Me.cb3.Location = New System.Drawing.Point(317, 87)
        Me.cb3.Name = "cb3"
        Me.cb3.Size = New System.Drawing.Size(237, 21)
        Me.cb3.TabIndex = 5
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(79, 112)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(232, 20)
        Me.TextBox3.TabIndex = 7
        Me.TextBox3.Text = "StreetAddress"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(79, 87)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.ReadOnly = True
        Me.TextBox4.Size = New System.Drawing.Size(232, 20)
        Me.TextBox4.TabIndex = 8
        Me.TextBox4.Text = "Company"
        '
        'cb8
        '
        Me.cb8.FormattingEnabled = True
        Me.cb8.Location = New System.Drawing.Point(317, 214)
        Me.cb8.Name = "cb8"
        Me.cb8.Size = New System.Drawing.Size(237, 21)
        Me.cb8.TabIndex = 14
        '
        'cb7
        '
        Me.cb7.FormattingEnabled = True
        Me.cb7.Location = New System.Drawing.Point(317, 189)
        Me.cb7.Name = "cb7"
        Me.cb7.Size = New System.Drawing.Size(237, 21)
        Me.cb7.TabIndex = 13
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(79, 214)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.ReadOnly = True
        Me.TextBox5.Size = New System.Drawing.Size(232, 20)
        Me.TextBox5.TabIndex = 15
        Me.TextBox5.Text = "Country"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(79, 189)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.ReadOnly = True
        Me.TextBox6.Size = New System.Drawing.Size(232, 20)
        Me.TextBox6.TabIndex = 16
        Me.TextBox6.Text = "PostalCode"
        '
        'cb6
        '
        Me.cb6.FormattingEnabled = True
        Me.cb6.Location = New System.Drawing.Point(317, 163)
        Me.cb6.Name = "cb6"
        Me.cb6.Size = New System.Drawing.Size(237, 21)
        Me.cb6.TabIndex = 10
        '
        'cb5
        '
        Me.cb5.FormattingEnabled = True
        Me.cb5.Location = New System.Drawing.Point(317, 138)
        Me.cb5.Name = "cb5"
        Me.cb5.Size = New System.Drawing.Size(237, 21)
        Me.cb5.TabIndex = 9
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(79, 163)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.ReadOnly = True
        Me.TextBox7.Size = New System.Drawing.Size(232, 20)
        Me.TextBox7.TabIndex = 11
        Me.TextBox7.Text = "State"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(79, 138)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.ReadOnly = True
        Me.TextBox8.Size = New System.Drawing.Size(232, 20)
        Me.TextBox8.TabIndex = 12
        Me.TextBox8.Text = "City"
        '
        'cb16
        '
        Me.cb16.FormattingEnabled = True
        Me.cb16.Location = New System.Drawing.Point(317, 418)
        Me.cb16.Name = "cb16"
        Me.cb16.Size = New System.Drawing.Size(237, 21)
        Me.cb16.TabIndex = 30
        '
        'cb15
        '
        Me.cb15.FormattingEnabled = True
        Me.cb15.Location = New System.Drawing.Point(317, 393)
        Me.cb15.Name = "cb15"
        Me.cb15.Size = New System.Drawing.Size(237, 21)
        Me.cb15.TabIndex = 29
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(79, 418)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.ReadOnly = True
        Me.TextBox9.Size = New System.Drawing.Size(232, 20)
        Me.TextBox9.TabIndex = 31
        Me.TextBox9.Text = "HomeState"
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(79, 393)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.ReadOnly = True
        Me.TextBox10.Size = New System.Drawing.Size(232, 20)
        Me.TextBox10.TabIndex = 32
        Me.TextBox10.Text = "HomeCity"
        '
        'cb14
        '
        Me.cb14.FormattingEnabled = True
        Me.cb14.Location = New System.Drawing.Point(317, 367)
        Me.cb14.Name = "cb14"
        Me.cb14.Size = New System.Drawing.Size(237, 21)
        Me.cb14.TabIndex = 26
        '
        'cb13
        '
        Me.cb13.FormattingEnabled = True
        Me.cb13.Location = New System.Drawing.Point(317, 342)
        Me.cb13.Name = "cb13"
        Me.cb13.Size = New System.Drawing.Size(237, 21)
        Me.cb13.TabIndex = 25
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(79, 367)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.ReadOnly = True
        Me.TextBox11.Size = New System.Drawing.Size(232, 20)
        Me.TextBox11.TabIndex = 27
        Me.TextBox11.Text = "HomeStreet"
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(79, 342)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.ReadOnly = True
        Me.TextBox12.Size = New System.Drawing.Size(232, 20)
        Me.TextBox12.TabIndex = 28
        Me.TextBox12.Text = "Website"
        '
        'cb12
        '
        Me.cb12.FormattingEnabled = True
        Me.cb12.Location = New System.Drawing.Point(317, 316)
        Me.cb12.Name = "cb12"
        Me.cb12.Size = New System.Drawing.Size(237, 21)
        Me.cb12.TabIndex = 22
        '
        'cb11
        '
        Me.cb11.FormattingEnabled = True
        Me.cb11.Location = New System.Drawing.Point(317, 291)
        Me.cb11.Name = "cb11"
        Me.cb11.Size = New System.Drawing.Size(237, 21)
        Me.cb11.TabIndex = 21
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(79, 316)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.ReadOnly = True
        Me.TextBox13.Size = New System.Drawing.Size(232, 20)
        Me.TextBox13.TabIndex = 23
        Me.TextBox13.Text = "Mobile"
        '
        'TextBox14
        '
        Me.TextBox14.Location = New System.Drawing.Point(79, 291)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.ReadOnly = True
        Me.TextBox14.Size = New System.Drawing.Size(232, 20)
        Me.TextBox14.TabIndex = 24
        Me.TextBox14.Text = "Fax"
        '
        'cb10
        '
        Me.cb10.FormattingEnabled = True
        Me.cb10.Location = New System.Drawing.Point(317, 265)
        Me.cb10.Name = "cb10"
        Me.cb10.Size = New System.Drawing.Size(237, 21)
        Me.cb10.TabIndex = 18
        '
        'cb9
        '
        Me.cb9.FormattingEnabled = True
        Me.cb9.Location = New System.Drawing.Point(317, 240)
        Me.cb9.Name = "cb9"
        Me.cb9.Size = New System.Drawing.Size(237, 21)
        Me.cb9.TabIndex = 17
        '
        'TextBox15
        '
        Me.TextBox15.Location = New System.Drawing.Point(79, 265)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.ReadOnly = True
        Me.TextBox15.Size = New System.Drawing.Size(232, 20)
        Me.TextBox15.TabIndex = 19
        Me.TextBox15.Text = "Phone"
        '
        'TextBox16
        '
        Me.TextBox16.Location = New System.Drawing.Point(79, 240)
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.ReadOnly = True
        Me.TextBox16.Size = New System.Drawing.Size(232, 20)
        Me.TextBox16.TabIndex = 20
        Me.TextBox16.Text = "Email"
        '
        'cb30
        '
        Me.cb30.FormattingEnabled = True
        Me.cb30.Location = New System.Drawing.Point(807, 342)
        Me.cb30.Name = "cb30"
        Me.cb30.Size = New System.Drawing.Size(237, 21)
        Me.cb30.TabIndex = 58
        '
        'cb29
        '
        Me.cb29.FormattingEnabled = True
        Me.cb29.Location = New System.Drawing.Point(807, 317)
        Me.cb29.Name = "cb29"
        Me.cb29.Size = New System.Drawing.Size(237, 21)
        Me.cb29.TabIndex = 57
        '
        'TextBox19
        '
        Me.TextBox19.Location = New System.Drawing.Point(569, 342)
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.ReadOnly = True
        Me.TextBox19.Size = New System.Drawing.Size(232, 20)
        Me.TextBox19.TabIndex = 59
        Me.TextBox19.Text = "Account Status"
        '
        'TextBox20
        '
        Me.TextBox20.Location = New System.Drawing.Point(569, 317)
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.ReadOnly = True
        Me.TextBox20.Size = New System.Drawing.Size(232, 20)
        Me.TextBox20.TabIndex = 60
        Me.TextBox20.Text = "Account Type"
        '
        'cb28
        '
        Me.cb28.FormattingEnabled = True
        Me.cb28.Location = New System.Drawing.Point(807, 291)
        Me.cb28.Name = "cb28"
        Me.cb28.Size = New System.Drawing.Size(237, 21)
        Me.cb28.TabIndex = 54
        '
        'cb27
        '
        Me.cb27.FormattingEnabled = True
        Me.cb27.Location = New System.Drawing.Point(807, 266)
        Me.cb27.Name = "cb27"
        Me.cb27.Size = New System.Drawing.Size(237, 21)
        Me.cb27.TabIndex = 53
        '
        'TextBox21
        '
        Me.TextBox21.Location = New System.Drawing.Point(569, 291)
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.ReadOnly = True
        Me.TextBox21.Size = New System.Drawing.Size(232, 20)
        Me.TextBox21.TabIndex = 55
        Me.TextBox21.Text = "Assistant Phone"
        '
        'TextBox22
        '
        Me.TextBox22.Location = New System.Drawing.Point(569, 266)
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.ReadOnly = True
        Me.TextBox22.Size = New System.Drawing.Size(232, 20)
        Me.TextBox22.TabIndex = 56
        Me.TextBox22.Text = "Assistant Name"
        '
        'cb26
        '
        Me.cb26.FormattingEnabled = True
        Me.cb26.Location = New System.Drawing.Point(807, 240)
        Me.cb26.Name = "cb26"
        Me.cb26.Size = New System.Drawing.Size(237, 21)
        Me.cb26.TabIndex = 50
        '
        'cb25
        '
        Me.cb25.FormattingEnabled = True
        Me.cb25.Location = New System.Drawing.Point(807, 215)
        Me.cb25.Name = "cb25"
        Me.cb25.Size = New System.Drawing.Size(237, 21)
        Me.cb25.TabIndex = 49
        '
        'TextBox23
        '
        Me.TextBox23.Location = New System.Drawing.Point(569, 240)
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.ReadOnly = True
        Me.TextBox23.Size = New System.Drawing.Size(232, 20)
        Me.TextBox23.TabIndex = 51
        Me.TextBox23.Text = "JobTitle"
        '
        'TextBox24
        '
        Me.TextBox24.Location = New System.Drawing.Point(569, 215)
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.ReadOnly = True
        Me.TextBox24.Size = New System.Drawing.Size(232, 20)
        Me.TextBox24.TabIndex = 52
        Me.TextBox24.Text = "Notes"
        '
        'cb24
        '
        Me.cb24.FormattingEnabled = True
        Me.cb24.Location = New System.Drawing.Point(807, 189)
        Me.cb24.Name = "cb24"
        Me.cb24.Size = New System.Drawing.Size(237, 21)
        Me.cb24.TabIndex = 46
        '
        'cb23
        '
        Me.cb23.FormattingEnabled = True
        Me.cb23.Location = New System.Drawing.Point(807, 164)
        Me.cb23.Name = "cb23"
        Me.cb23.Size = New System.Drawing.Size(237, 21)
        Me.cb23.TabIndex = 45
        '
        'TextBox25
        '
        Me.TextBox25.Location = New System.Drawing.Point(569, 189)
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.ReadOnly = True
        Me.TextBox25.Size = New System.Drawing.Size(232, 20)
        Me.TextBox25.TabIndex = 47
        Me.TextBox25.Text = "OtherPhone"
        '
        'TextBox26
        '
        Me.TextBox26.Location = New System.Drawing.Point(569, 164)
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.ReadOnly = True
        Me.TextBox26.Size = New System.Drawing.Size(232, 20)
        Me.TextBox26.TabIndex = 48
        Me.TextBox26.Text = "LeadSource"
        '
        'cb22
        '
        Me.cb22.FormattingEnabled = True
        Me.cb22.Location = New System.Drawing.Point(807, 138)
        Me.cb22.Name = "cb22"
        Me.cb22.Size = New System.Drawing.Size(237, 21)
        Me.cb22.TabIndex = 42
        '
        'cb21
        '
        Me.cb21.FormattingEnabled = True
        Me.cb21.Location = New System.Drawing.Point(807, 113)
        Me.cb21.Name = "cb21"
        Me.cb21.Size = New System.Drawing.Size(237, 21)
        Me.cb21.TabIndex = 41
        '
        'TextBox27
        '
        Me.TextBox27.Location = New System.Drawing.Point(569, 138)
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.ReadOnly = True
        Me.TextBox27.Size = New System.Drawing.Size(232, 20)
        Me.TextBox27.TabIndex = 43
        Me.TextBox27.Text = "Team"
        '
        'TextBox28
        '
        Me.TextBox28.Location = New System.Drawing.Point(569, 113)
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.ReadOnly = True
        Me.TextBox28.Size = New System.Drawing.Size(232, 20)
        Me.TextBox28.TabIndex = 44
        Me.TextBox28.Text = "AccountManager"
        '
        'cb20
        '
        Me.cb20.FormattingEnabled = True
        Me.cb20.Location = New System.Drawing.Point(807, 87)
        Me.cb20.Name = "cb20"
        Me.cb20.Size = New System.Drawing.Size(237, 21)
        Me.cb20.TabIndex = 38
        '
        'cb19
        '
        Me.cb19.FormattingEnabled = True
        Me.cb19.Location = New System.Drawing.Point(807, 62)
        Me.cb19.Name = "cb19"
        Me.cb19.Size = New System.Drawing.Size(237, 21)
        Me.cb19.TabIndex = 37
        '
        'TextBox29
        '
        Me.TextBox29.Location = New System.Drawing.Point(569, 87)
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.ReadOnly = True
        Me.TextBox29.Size = New System.Drawing.Size(232, 20)
        Me.TextBox29.TabIndex = 39
        Me.TextBox29.Text = "ContactType"
        '
        'TextBox30
        '
        Me.TextBox30.Location = New System.Drawing.Point(569, 62)
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.ReadOnly = True
        Me.TextBox30.Size = New System.Drawing.Size(232, 20)
        Me.TextBox30.TabIndex = 40
        Me.TextBox30.Text = "HomePhone"
        '
        'cb18
        '
        Me.cb18.FormattingEnabled = True
        Me.cb18.Location = New System.Drawing.Point(807, 36)
        Me.cb18.Name = "cb18"
        Me.cb18.Size = New System.Drawing.Size(237, 21)
        Me.cb18.TabIndex = 34
        '
        'cb17
        '
        Me.cb17.FormattingEnabled = True
        Me.cb17.Location = New System.Drawing.Point(317, 444)
        Me.cb17.Name = "cb17"
        Me.cb17.Size = New System.Drawing.Size(237, 21)
        Me.cb17.TabIndex = 33
        '
        'TextBox31
        '
        Me.TextBox31.Location = New System.Drawing.Point(569, 36)
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.ReadOnly = True
        Me.TextBox31.Size = New System.Drawing.Size(232, 20)
        Me.TextBox31.TabIndex = 35
        Me.TextBox31.Text = "HomeCountry"
        '
        'TextBox32
        '
        Me.TextBox32.Location = New System.Drawing.Point(79, 444)
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.ReadOnly = True
        Me.TextBox32.Size = New System.Drawing.Size(232, 20)
        Me.TextBox32.TabIndex = 36
        Me.TextBox32.Text = "HomeZip"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(483, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(174, 13)
        Me.Label1.TabIndex = 65
        Me.Label1.Text = "Match Column header to field name"
        '
        'cb31
        '
        Me.cb31.FormattingEnabled = True
        Me.cb31.Location = New System.Drawing.Point(807, 368)
        Me.cb31.Name = "cb31"
        Me.cb31.Size = New System.Drawing.Size(237, 21)
        Me.cb31.TabIndex = 66
        '
        'TextBox17
        '
        Me.TextBox17.Location = New System.Drawing.Point(569, 368)
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.ReadOnly = True
        Me.TextBox17.Size = New System.Drawing.Size(232, 20)
        Me.TextBox17.TabIndex = 67
        Me.TextBox17.Text = "User1"
        '
        'cb32
        '
        Me.cb32.FormattingEnabled = True
        Me.cb32.Location = New System.Drawing.Point(807, 394)
        Me.cb32.Name = "cb32"
        Me.cb32.Size = New System.Drawing.Size(237, 21)
        Me.cb32.TabIndex = 68
        '
        'TextBox18
        '
        Me.TextBox18.Location = New System.Drawing.Point(569, 394)
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.ReadOnly = True
        Me.TextBox18.Size = New System.Drawing.Size(232, 20)
        Me.TextBox18.TabIndex = 69
        Me.TextBox18.Text = "User2"
        '
        'cb33
        '
        Me.cb33.FormattingEnabled = True
        Me.cb33.Location = New System.Drawing.Point(807, 420)
        Me.cb33.Name = "cb33"
        Me.cb33.Size = New System.Drawing.Size(237, 21)
        Me.cb33.TabIndex = 70
        '
        'TextBox33
        '
        Me.TextBox33.Location = New System.Drawing.Point(569, 420)
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.ReadOnly = True
        Me.TextBox33.Size = New System.Drawing.Size(232, 20)
        Me.TextBox33.TabIndex = 71
        Me.TextBox33.Text = "User3"
        '
        'cb34
        '
        Me.cb34.FormattingEnabled = True
        Me.cb34.Location = New System.Drawing.Point(807, 447)
        Me.cb34.Name = "cb34"
        Me.cb34.Size = New System.Drawing.Size(237, 21)
        Me.cb34.TabIndex = 72
        '
        'TextBox34
        '
        Me.TextBox34.Location = New System.Drawing.Point(569, 447)
        Me.TextBox34.Name = "TextBox34"
        Me.TextBox34.ReadOnly = True
        Me.TextBox34.Size = New System.Drawing.Size(232, 20)
        Me.TextBox34.TabIndex = 73
        Me.TextBox34.Text = "User4"
        '
        'ImportSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1120, 534)
        Me.Controls.Add(Me.cb34)
        Me.Controls.Add(Me.TextBox34)
        Me.Controls.Add(Me.cb33)
        Me.Controls.Add(Me.TextBox33)
        Me.Controls.Add(Me.cb32)
        Me.Controls.Add(Me.TextBox18)
        Me.Controls.Add(Me.cb31)
        Me.Controls.Add(Me.TextBox17)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cb30)
        Me.Controls.Add(Me.cb29)
        Me.Controls.Add(Me.TextBox19)
        Me.Controls.Add(Me.TextBox20)
        Me.Controls.Add(Me.cb28)
        Me.Controls.Add(Me.cb27)
        Me.Controls.Add(Me.TextBox21)
        Me.Controls.Add(Me.TextBox22)
        Me.Controls.Add(Me.cb26)
        Me.Controls.Add(Me.cb25)
        Me.Controls.Add(Me.TextBox23)
        Me.Controls.Add(Me.TextBox24)
        Me.Controls.Add(Me.cb24)
        Me.Controls.Add(Me.cb23)
        Me.Controls.Add(Me.TextBox25)
        Me.Controls.Add(Me.TextBox26)
        Me.Controls.Add(Me.cb22)
        Me.Controls.Add(Me.cb21)
        Me.Controls.Add(Me.TextBox27)
        Me.Controls.Add(Me.TextBox28)
        Me.Controls.Add(Me.cb20)
        Me.Controls.Add(Me.cb19)
        Me.Controls.Add(Me.TextBox29)
        Me.Controls.Add(Me.TextBox30)
        Me.Controls.Add(Me.cb18)
        Me.Controls.Add(Me.cb17)
        Me.Controls.Add(Me.TextBox31)
        Me.Controls.Add(Me.TextBox32)
        Me.Controls.Add(Me.cb16)
        Me.Controls.Add(Me.cb15)
        Me.Controls.Add(Me.TextBox9)
        Me.Controls.Add(Me.TextBox10)
        Me.Controls.Add(Me.cb14)
        Me.Controls.Add(Me.cb13)
        Me.Controls.Add(Me.TextBox11)
        Me.Controls.Add(Me.TextBox12)
        Me.Controls.Add(Me.cb12)
        Me.Controls.Add(Me.cb11)
        Me.Controls.Add(Me.TextBox13)
        Me.Controls.Add(Me.TextBox14)
        Me.Controls.Add(Me.cb10)
        Me.Controls.Add(Me.cb9)
        Me.Controls.Add(Me.TextBox15)
        Me.Controls.Add(Me.TextBox16)
        Me.Controls.Add(Me.cb8)
        Me.Controls.Add(Me.cb7)
        Me.Controls.Add(Me.TextBox5)
        Me.Controls.Add(Me.TextBox6)
        Me.Controls.Add(Me.cb6)
        Me.Controls.Add(Me.cb5)
        Me.Controls.Add(Me.TextBox7)
        Me.Controls.Add(Me.TextBox8)
        Me.Controls.Add(Me.cb4)
        Me.Controls.Add(Me.cb3)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.cb2)
        Me.Controls.Add(Me.cb1)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ImportSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select the column associated with the field"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cb2 As System.Windows.Forms.ComboBox
    Friend WithEvents cb1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents cb4 As System.Windows.Forms.ComboBox
    Friend WithEvents cb3 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents cb8 As System.Windows.Forms.ComboBox
    Friend WithEvents cb7 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents cb6 As System.Windows.Forms.ComboBox
    Friend WithEvents cb5 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents cb16 As System.Windows.Forms.ComboBox
    Friend WithEvents cb15 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents cb14 As System.Windows.Forms.ComboBox
    Friend WithEvents cb13 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents cb12 As System.Windows.Forms.ComboBox
    Friend WithEvents cb11 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents cb10 As System.Windows.Forms.ComboBox
    Friend WithEvents cb9 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents cb30 As System.Windows.Forms.ComboBox
    Friend WithEvents cb29 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox19 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox20 As System.Windows.Forms.TextBox
    Friend WithEvents cb28 As System.Windows.Forms.ComboBox
    Friend WithEvents cb27 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox21 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox22 As System.Windows.Forms.TextBox
    Friend WithEvents cb26 As System.Windows.Forms.ComboBox
    Friend WithEvents cb25 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox23 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox24 As System.Windows.Forms.TextBox
    Friend WithEvents cb24 As System.Windows.Forms.ComboBox
    Friend WithEvents cb23 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox25 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox26 As System.Windows.Forms.TextBox
    Friend WithEvents cb22 As System.Windows.Forms.ComboBox
    Friend WithEvents cb21 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox27 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox28 As System.Windows.Forms.TextBox
    Friend WithEvents cb20 As System.Windows.Forms.ComboBox
    Friend WithEvents cb19 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox29 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox30 As System.Windows.Forms.TextBox
    Friend WithEvents cb18 As System.Windows.Forms.ComboBox
    Friend WithEvents cb17 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox31 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox32 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cb31 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents cb32 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox18 As System.Windows.Forms.TextBox
    Friend WithEvents cb33 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox33 As System.Windows.Forms.TextBox
    Friend WithEvents cb34 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox34 As System.Windows.Forms.TextBox
End Class
