<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainScreen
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainScreen))
        Me.SelctedContacts = New MetroFramework.Controls.MetroLink()
        Me.SearchContacts = New MetroFramework.Controls.MetroLink()
        Me.AllContacts = New MetroFramework.Controls.MetroLink()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GetToken = New MetroFramework.Controls.MetroLink()
        Me.ConstantContactToken = New MetroFramework.Controls.MetroTextBox()
        Me.TokenText = New MetroFramework.Drawing.Html.HtmlLabel()
        Me.SaveToken = New MetroFramework.Controls.MetroLink()
        Me.MainWindow = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Search = New System.Windows.Forms.Panel()
        Me.MetroLink8 = New MetroFramework.Controls.MetroLink()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.MetroComboBox6 = New MetroFramework.Controls.MetroComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.MetroComboBox5 = New MetroFramework.Controls.MetroComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.MetroComboBox4 = New MetroFramework.Controls.MetroComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MetroComboBox3 = New MetroFramework.Controls.MetroComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.MetroComboBox2 = New MetroFramework.Controls.MetroComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MetroComboBox1 = New MetroFramework.Controls.MetroComboBox()
        Me.MetroLink7 = New MetroFramework.Controls.MetroLink()
        Me.SelectList = New System.Windows.Forms.Panel()
        Me.SelectEmailAll = New System.Windows.Forms.CheckBox()
        Me.ContactsLoading = New System.Windows.Forms.Label()
        Me.MetroLink5 = New MetroFramework.Controls.MetroLink()
        Me.MetroLink1 = New MetroFramework.Controls.MetroLink()
        Me.SelectLists = New MetroFramework.Controls.MetroLink()
        Me.CTCTLists = New System.Windows.Forms.CheckedListBox()
        Me.NewList = New System.Windows.Forms.Panel()
        Me.ListName = New MetroFramework.Controls.MetroTextBox()
        Me.MetroLink6 = New MetroFramework.Controls.MetroLink()
        Me.MetroLink2 = New MetroFramework.Controls.MetroLink()
        Me.RunImport = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.MetroLink3 = New MetroFramework.Controls.MetroLink()
        Me.MetroLink9 = New MetroFramework.Controls.MetroLink()
        Me.NumberOfContacts = New System.Windows.Forms.Label()
        Me.MetroLink4 = New MetroFramework.Controls.MetroLink()
        Me.MetroLabel1 = New MetroFramework.Controls.MetroLabel()
        Me.MyCompany = New MetroFramework.Controls.MetroTextBox()
        Me.MyStreet = New MetroFramework.Controls.MetroTextBox()
        Me.MyCity = New MetroFramework.Controls.MetroTextBox()
        Me.MyState = New MetroFramework.Controls.MetroTextBox()
        Me.MyZip = New MetroFramework.Controls.MetroTextBox()
        Me.MyCountry = New MetroFramework.Controls.MetroTextBox()
        Me.MyFromEmail = New MetroFramework.Controls.MetroTextBox()
        Me.MyFromName = New MetroFramework.Controls.MetroTextBox()
        Me.MySubject = New MetroFramework.Controls.MetroTextBox()
        Me.MyLanguage = New MetroFramework.Controls.MetroTextBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainWindow.SuspendLayout()
        Me.Search.SuspendLayout()
        Me.SelectList.SuspendLayout()
        Me.NewList.SuspendLayout()
        Me.RunImport.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SelctedContacts
        '
        Me.SelctedContacts.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.SelctedContacts.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.SelctedContacts.FontSize = MetroFramework.MetroLinkSize.Tall
        Me.SelctedContacts.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.SelctedContacts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SelctedContacts.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SelctedContacts.ImageSize = 55
        Me.SelctedContacts.Location = New System.Drawing.Point(3, 38)
        Me.SelctedContacts.Name = "SelctedContacts"
        Me.SelctedContacts.Size = New System.Drawing.Size(370, 77)
        Me.SelctedContacts.TabIndex = 16
        Me.SelctedContacts.Text = "Selected Contacts"
        Me.SelctedContacts.Theme = MetroFramework.MetroThemeStyle.Light
        Me.SelctedContacts.UseSelectable = True
        '
        'SearchContacts
        '
        Me.SearchContacts.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.SearchContacts.BackColor = System.Drawing.Color.Black
        Me.SearchContacts.Enabled = False
        Me.SearchContacts.FontSize = MetroFramework.MetroLinkSize.Tall
        Me.SearchContacts.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.SearchContacts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SearchContacts.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SearchContacts.ImageSize = 55
        Me.SearchContacts.Location = New System.Drawing.Point(1, 362)
        Me.SearchContacts.Name = "SearchContacts"
        Me.SearchContacts.Size = New System.Drawing.Size(370, 77)
        Me.SearchContacts.TabIndex = 17
        Me.SearchContacts.Text = "Search Contacts"
        Me.SearchContacts.Theme = MetroFramework.MetroThemeStyle.Light
        Me.SearchContacts.UseSelectable = True
        Me.SearchContacts.Visible = False
        '
        'AllContacts
        '
        Me.AllContacts.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.AllContacts.BackColor = System.Drawing.Color.Black
        Me.AllContacts.FontSize = MetroFramework.MetroLinkSize.Tall
        Me.AllContacts.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.AllContacts.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.AllContacts.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AllContacts.ImageSize = 55
        Me.AllContacts.Location = New System.Drawing.Point(3, 121)
        Me.AllContacts.Name = "AllContacts"
        Me.AllContacts.Size = New System.Drawing.Size(367, 77)
        Me.AllContacts.TabIndex = 18
        Me.AllContacts.Text = "All Contacts"
        Me.AllContacts.Theme = MetroFramework.MetroThemeStyle.Light
        Me.AllContacts.UseSelectable = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(3, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(56, 52)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 20
        Me.PictureBox1.TabStop = False
        '
        'GetToken
        '
        Me.GetToken.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.GetToken.Location = New System.Drawing.Point(56, 215)
        Me.GetToken.Name = "GetToken"
        Me.GetToken.Size = New System.Drawing.Size(232, 23)
        Me.GetToken.TabIndex = 22
        Me.GetToken.Text = "Get Mailchimp API Key"
        Me.GetToken.UseSelectable = True
        '
        'ConstantContactToken
        '
        '
        '
        '
        Me.ConstantContactToken.CustomButton.Image = Nothing
        Me.ConstantContactToken.CustomButton.Location = New System.Drawing.Point(289, 1)
        Me.ConstantContactToken.CustomButton.Name = ""
        Me.ConstantContactToken.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.ConstantContactToken.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.ConstantContactToken.CustomButton.TabIndex = 1
        Me.ConstantContactToken.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.ConstantContactToken.CustomButton.UseSelectable = True
        Me.ConstantContactToken.CustomButton.Visible = False
        Me.ConstantContactToken.Lines = New String(-1) {}
        Me.ConstantContactToken.Location = New System.Drawing.Point(27, 287)
        Me.ConstantContactToken.MaxLength = 32767
        Me.ConstantContactToken.Name = "ConstantContactToken"
        Me.ConstantContactToken.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.ConstantContactToken.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ConstantContactToken.SelectedText = ""
        Me.ConstantContactToken.SelectionLength = 0
        Me.ConstantContactToken.SelectionStart = 0
        Me.ConstantContactToken.ShortcutsEnabled = True
        Me.ConstantContactToken.Size = New System.Drawing.Size(311, 23)
        Me.ConstantContactToken.TabIndex = 23
        Me.ConstantContactToken.UseSelectable = True
        Me.ConstantContactToken.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.ConstantContactToken.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'TokenText
        '
        Me.TokenText.AutoScroll = True
        Me.TokenText.AutoScrollMinSize = New System.Drawing.Size(78, 23)
        Me.TokenText.AutoSize = False
        Me.TokenText.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TokenText.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TokenText.Location = New System.Drawing.Point(118, 258)
        Me.TokenText.Name = "TokenText"
        Me.TokenText.Size = New System.Drawing.Size(156, 23)
        Me.TokenText.TabIndex = 24
        Me.TokenText.Text = "Enter API Key"
        '
        'SaveToken
        '
        Me.SaveToken.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.SaveToken.Location = New System.Drawing.Point(137, 317)
        Me.SaveToken.Name = "SaveToken"
        Me.SaveToken.Size = New System.Drawing.Size(75, 23)
        Me.SaveToken.TabIndex = 25
        Me.SaveToken.Text = "Save"
        Me.SaveToken.UseSelectable = True
        '
        'MainWindow
        '
        Me.MainWindow.AutoScroll = True
        Me.MainWindow.Controls.Add(Me.Label1)
        Me.MainWindow.Controls.Add(Me.AllContacts)
        Me.MainWindow.Controls.Add(Me.SearchContacts)
        Me.MainWindow.Controls.Add(Me.GetToken)
        Me.MainWindow.Controls.Add(Me.ConstantContactToken)
        Me.MainWindow.Controls.Add(Me.SelctedContacts)
        Me.MainWindow.Controls.Add(Me.SaveToken)
        Me.MainWindow.Controls.Add(Me.TokenText)
        Me.MainWindow.Location = New System.Drawing.Point(0, 58)
        Me.MainWindow.Name = "MainWindow"
        Me.MainWindow.Size = New System.Drawing.Size(374, 442)
        Me.MainWindow.TabIndex = 26
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(286, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Select how you want to upload your contacts to MailChimp."
        '
        'Search
        '
        Me.Search.Controls.Add(Me.MetroLink8)
        Me.Search.Controls.Add(Me.Label7)
        Me.Search.Controls.Add(Me.MetroComboBox6)
        Me.Search.Controls.Add(Me.Label6)
        Me.Search.Controls.Add(Me.MetroComboBox5)
        Me.Search.Controls.Add(Me.Label5)
        Me.Search.Controls.Add(Me.MetroComboBox4)
        Me.Search.Controls.Add(Me.Label4)
        Me.Search.Controls.Add(Me.MetroComboBox3)
        Me.Search.Controls.Add(Me.Label3)
        Me.Search.Controls.Add(Me.MetroComboBox2)
        Me.Search.Controls.Add(Me.Label2)
        Me.Search.Controls.Add(Me.MetroComboBox1)
        Me.Search.Controls.Add(Me.MetroLink7)
        Me.Search.Location = New System.Drawing.Point(23, 513)
        Me.Search.Name = "Search"
        Me.Search.Size = New System.Drawing.Size(374, 346)
        Me.Search.TabIndex = 27
        Me.Search.Visible = False
        '
        'MetroLink8
        '
        Me.MetroLink8.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.MetroLink8.BackColor = System.Drawing.Color.Black
        Me.MetroLink8.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.MetroLink8.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MetroLink8.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MetroLink8.ImageSize = 55
        Me.MetroLink8.Location = New System.Drawing.Point(132, 300)
        Me.MetroLink8.Name = "MetroLink8"
        Me.MetroLink8.Size = New System.Drawing.Size(119, 30)
        Me.MetroLink8.TabIndex = 34
        Me.MetroLink8.Text = "Search"
        Me.MetroLink8.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MetroLink8.UseSelectable = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(44, 236)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(49, 13)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Category"
        '
        'MetroComboBox6
        '
        Me.MetroComboBox6.FormattingEnabled = True
        Me.MetroComboBox6.ItemHeight = 23
        Me.MetroComboBox6.Location = New System.Drawing.Point(153, 220)
        Me.MetroComboBox6.Name = "MetroComboBox6"
        Me.MetroComboBox6.Size = New System.Drawing.Size(184, 29)
        Me.MetroComboBox6.TabIndex = 32
        Me.MetroComboBox6.UseSelectable = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(44, 196)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 13)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "State"
        '
        'MetroComboBox5
        '
        Me.MetroComboBox5.FormattingEnabled = True
        Me.MetroComboBox5.ItemHeight = 23
        Me.MetroComboBox5.Location = New System.Drawing.Point(153, 180)
        Me.MetroComboBox5.Name = "MetroComboBox5"
        Me.MetroComboBox5.Size = New System.Drawing.Size(184, 29)
        Me.MetroComboBox5.TabIndex = 30
        Me.MetroComboBox5.UseSelectable = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(44, 164)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 13)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "City"
        '
        'MetroComboBox4
        '
        Me.MetroComboBox4.FormattingEnabled = True
        Me.MetroComboBox4.ItemHeight = 23
        Me.MetroComboBox4.Location = New System.Drawing.Point(153, 148)
        Me.MetroComboBox4.Name = "MetroComboBox4"
        Me.MetroComboBox4.Size = New System.Drawing.Size(184, 29)
        Me.MetroComboBox4.TabIndex = 28
        Me.MetroComboBox4.UseSelectable = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(44, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 27
        Me.Label4.Text = "Joib Title"
        '
        'MetroComboBox3
        '
        Me.MetroComboBox3.FormattingEnabled = True
        Me.MetroComboBox3.ItemHeight = 23
        Me.MetroComboBox3.Location = New System.Drawing.Point(153, 113)
        Me.MetroComboBox3.Name = "MetroComboBox3"
        Me.MetroComboBox3.Size = New System.Drawing.Size(184, 29)
        Me.MetroComboBox3.TabIndex = 26
        Me.MetroComboBox3.UseSelectable = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(44, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Contact Type"
        '
        'MetroComboBox2
        '
        Me.MetroComboBox2.FormattingEnabled = True
        Me.MetroComboBox2.ItemHeight = 23
        Me.MetroComboBox2.Location = New System.Drawing.Point(153, 78)
        Me.MetroComboBox2.Name = "MetroComboBox2"
        Me.MetroComboBox2.Size = New System.Drawing.Size(184, 29)
        Me.MetroComboBox2.TabIndex = 24
        Me.MetroComboBox2.UseSelectable = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(44, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Account Manager"
        '
        'MetroComboBox1
        '
        Me.MetroComboBox1.FormattingEnabled = True
        Me.MetroComboBox1.ItemHeight = 23
        Me.MetroComboBox1.Location = New System.Drawing.Point(153, 43)
        Me.MetroComboBox1.Name = "MetroComboBox1"
        Me.MetroComboBox1.Size = New System.Drawing.Size(184, 29)
        Me.MetroComboBox1.TabIndex = 22
        Me.MetroComboBox1.UseSelectable = True
        '
        'MetroLink7
        '
        Me.MetroLink7.BackColor = System.Drawing.Color.LightGray
        Me.MetroLink7.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink7.Image = CType(resources.GetObject("MetroLink7.Image"), System.Drawing.Image)
        Me.MetroLink7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MetroLink7.Location = New System.Drawing.Point(3, 0)
        Me.MetroLink7.Name = "MetroLink7"
        Me.MetroLink7.Size = New System.Drawing.Size(70, 20)
        Me.MetroLink7.TabIndex = 21
        Me.MetroLink7.Text = "Back"
        Me.MetroLink7.UseSelectable = True
        '
        'SelectList
        '
        Me.SelectList.Controls.Add(Me.SelectEmailAll)
        Me.SelectList.Controls.Add(Me.ContactsLoading)
        Me.SelectList.Controls.Add(Me.MetroLink5)
        Me.SelectList.Controls.Add(Me.MetroLink1)
        Me.SelectList.Controls.Add(Me.SelectLists)
        Me.SelectList.Controls.Add(Me.CTCTLists)
        Me.SelectList.Location = New System.Drawing.Point(403, 58)
        Me.SelectList.Name = "SelectList"
        Me.SelectList.Size = New System.Drawing.Size(346, 354)
        Me.SelectList.TabIndex = 28
        Me.SelectList.Visible = False
        '
        'SelectEmailAll
        '
        Me.SelectEmailAll.AutoSize = True
        Me.SelectEmailAll.Location = New System.Drawing.Point(57, 323)
        Me.SelectEmailAll.Name = "SelectEmailAll"
        Me.SelectEmailAll.Size = New System.Drawing.Size(222, 17)
        Me.SelectEmailAll.TabIndex = 26
        Me.SelectEmailAll.Text = "Select All expanded Items in Current View"
        Me.SelectEmailAll.UseVisualStyleBackColor = True
        Me.SelectEmailAll.Visible = False
        '
        'ContactsLoading
        '
        Me.ContactsLoading.AutoSize = True
        Me.ContactsLoading.ForeColor = System.Drawing.Color.Maroon
        Me.ContactsLoading.Location = New System.Drawing.Point(79, 11)
        Me.ContactsLoading.MinimumSize = New System.Drawing.Size(250, 0)
        Me.ContactsLoading.Name = "ContactsLoading"
        Me.ContactsLoading.Size = New System.Drawing.Size(250, 13)
        Me.ContactsLoading.TabIndex = 22
        '
        'MetroLink5
        '
        Me.MetroLink5.BackColor = System.Drawing.Color.LightGray
        Me.MetroLink5.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink5.Image = CType(resources.GetObject("MetroLink5.Image"), System.Drawing.Image)
        Me.MetroLink5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MetroLink5.Location = New System.Drawing.Point(3, 3)
        Me.MetroLink5.Name = "MetroLink5"
        Me.MetroLink5.Size = New System.Drawing.Size(70, 20)
        Me.MetroLink5.TabIndex = 21
        Me.MetroLink5.Text = "Back"
        Me.MetroLink5.UseSelectable = True
        '
        'MetroLink1
        '
        Me.MetroLink1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.MetroLink1.BackColor = System.Drawing.Color.Black
        Me.MetroLink1.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.MetroLink1.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MetroLink1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MetroLink1.ImageSize = 55
        Me.MetroLink1.Location = New System.Drawing.Point(105, 287)
        Me.MetroLink1.Name = "MetroLink1"
        Me.MetroLink1.Size = New System.Drawing.Size(119, 30)
        Me.MetroLink1.TabIndex = 19
        Me.MetroLink1.Text = "New Audience"
        Me.MetroLink1.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MetroLink1.UseSelectable = True
        '
        'SelectLists
        '
        Me.SelectLists.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.SelectLists.BackColor = System.Drawing.Color.Black
        Me.SelectLists.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.SelectLists.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.SelectLists.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SelectLists.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.SelectLists.ImageSize = 55
        Me.SelectLists.Location = New System.Drawing.Point(105, 251)
        Me.SelectLists.Name = "SelectLists"
        Me.SelectLists.Size = New System.Drawing.Size(119, 30)
        Me.SelectLists.TabIndex = 18
        Me.SelectLists.Text = "Select Audience(s)"
        Me.SelectLists.Theme = MetroFramework.MetroThemeStyle.Light
        Me.SelectLists.UseSelectable = True
        '
        'CTCTLists
        '
        Me.CTCTLists.FormattingEnabled = True
        Me.CTCTLists.Location = New System.Drawing.Point(27, 29)
        Me.CTCTLists.Name = "CTCTLists"
        Me.CTCTLists.Size = New System.Drawing.Size(288, 214)
        Me.CTCTLists.TabIndex = 0
        '
        'NewList
        '
        Me.NewList.Controls.Add(Me.MyLanguage)
        Me.NewList.Controls.Add(Me.MySubject)
        Me.NewList.Controls.Add(Me.MyFromName)
        Me.NewList.Controls.Add(Me.MyFromEmail)
        Me.NewList.Controls.Add(Me.MyCountry)
        Me.NewList.Controls.Add(Me.MyZip)
        Me.NewList.Controls.Add(Me.MyState)
        Me.NewList.Controls.Add(Me.MyCity)
        Me.NewList.Controls.Add(Me.MyStreet)
        Me.NewList.Controls.Add(Me.MyCompany)
        Me.NewList.Controls.Add(Me.ListName)
        Me.NewList.Controls.Add(Me.MetroLink6)
        Me.NewList.Controls.Add(Me.MetroLink2)
        Me.NewList.Location = New System.Drawing.Point(460, 438)
        Me.NewList.Name = "NewList"
        Me.NewList.Size = New System.Drawing.Size(297, 421)
        Me.NewList.TabIndex = 29
        Me.NewList.Visible = False
        '
        'ListName
        '
        '
        '
        '
        Me.ListName.CustomButton.Image = Nothing
        Me.ListName.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.ListName.CustomButton.Name = ""
        Me.ListName.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.ListName.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.ListName.CustomButton.TabIndex = 1
        Me.ListName.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.ListName.CustomButton.UseSelectable = True
        Me.ListName.CustomButton.Visible = False
        Me.ListName.Lines = New String(-1) {}
        Me.ListName.Location = New System.Drawing.Point(70, 39)
        Me.ListName.MaxLength = 32767
        Me.ListName.Name = "ListName"
        Me.ListName.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.ListName.PromptText = "Enter Audience Name"
        Me.ListName.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.ListName.SelectedText = ""
        Me.ListName.SelectionLength = 0
        Me.ListName.SelectionStart = 0
        Me.ListName.ShortcutsEnabled = True
        Me.ListName.Size = New System.Drawing.Size(173, 23)
        Me.ListName.TabIndex = 22
        Me.ListName.UseSelectable = True
        Me.ListName.WaterMark = "Enter Audience Name"
        Me.ListName.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.ListName.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MetroLink6
        '
        Me.MetroLink6.BackColor = System.Drawing.Color.LightGray
        Me.MetroLink6.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink6.Image = CType(resources.GetObject("MetroLink6.Image"), System.Drawing.Image)
        Me.MetroLink6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MetroLink6.Location = New System.Drawing.Point(3, 3)
        Me.MetroLink6.Name = "MetroLink6"
        Me.MetroLink6.Size = New System.Drawing.Size(70, 20)
        Me.MetroLink6.TabIndex = 21
        Me.MetroLink6.Text = "Back"
        Me.MetroLink6.UseSelectable = True
        '
        'MetroLink2
        '
        Me.MetroLink2.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.MetroLink2.BackColor = System.Drawing.Color.Black
        Me.MetroLink2.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.MetroLink2.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MetroLink2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MetroLink2.ImageSize = 55
        Me.MetroLink2.Location = New System.Drawing.Point(88, 376)
        Me.MetroLink2.Name = "MetroLink2"
        Me.MetroLink2.Size = New System.Drawing.Size(119, 30)
        Me.MetroLink2.TabIndex = 19
        Me.MetroLink2.Text = "Add Audience"
        Me.MetroLink2.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MetroLink2.UseSelectable = True
        '
        'RunImport
        '
        Me.RunImport.BackColor = System.Drawing.Color.WhiteSmoke
        Me.RunImport.Controls.Add(Me.Panel1)
        Me.RunImport.Controls.Add(Me.MetroLink4)
        Me.RunImport.Location = New System.Drawing.Point(790, 307)
        Me.RunImport.Name = "RunImport"
        Me.RunImport.Size = New System.Drawing.Size(334, 313)
        Me.RunImport.TabIndex = 30
        Me.RunImport.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.MetroLink3)
        Me.Panel1.Controls.Add(Me.MetroLink9)
        Me.Panel1.Controls.Add(Me.NumberOfContacts)
        Me.Panel1.Location = New System.Drawing.Point(44, 29)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(243, 249)
        Me.Panel1.TabIndex = 23
        '
        'MetroLink3
        '
        Me.MetroLink3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.MetroLink3.BackColor = System.Drawing.Color.Black
        Me.MetroLink3.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.MetroLink3.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MetroLink3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MetroLink3.ImageSize = 55
        Me.MetroLink3.Location = New System.Drawing.Point(57, 46)
        Me.MetroLink3.Name = "MetroLink3"
        Me.MetroLink3.Size = New System.Drawing.Size(119, 30)
        Me.MetroLink3.TabIndex = 19
        Me.MetroLink3.Text = "Run Import"
        Me.MetroLink3.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MetroLink3.UseSelectable = True
        Me.MetroLink3.Visible = False
        '
        'MetroLink9
        '
        Me.MetroLink9.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.MetroLink9.BackColor = System.Drawing.Color.Black
        Me.MetroLink9.FontSize = MetroFramework.MetroLinkSize.Medium
        Me.MetroLink9.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.MetroLink9.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MetroLink9.ImageSize = 55
        Me.MetroLink9.Location = New System.Drawing.Point(27, 143)
        Me.MetroLink9.Name = "MetroLink9"
        Me.MetroLink9.Size = New System.Drawing.Size(173, 30)
        Me.MetroLink9.TabIndex = 22
        Me.MetroLink9.Text = "Open Import Document"
        Me.MetroLink9.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MetroLink9.UseSelectable = True
        Me.MetroLink9.Visible = False
        '
        'NumberOfContacts
        '
        Me.NumberOfContacts.AutoSize = True
        Me.NumberOfContacts.Location = New System.Drawing.Point(29, 15)
        Me.NumberOfContacts.Name = "NumberOfContacts"
        Me.NumberOfContacts.Size = New System.Drawing.Size(101, 13)
        Me.NumberOfContacts.TabIndex = 21
        Me.NumberOfContacts.Text = "Number of Contacts"
        '
        'MetroLink4
        '
        Me.MetroLink4.BackColor = System.Drawing.Color.LightGray
        Me.MetroLink4.FontWeight = MetroFramework.MetroLinkWeight.Light
        Me.MetroLink4.Image = CType(resources.GetObject("MetroLink4.Image"), System.Drawing.Image)
        Me.MetroLink4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MetroLink4.Location = New System.Drawing.Point(3, 3)
        Me.MetroLink4.Name = "MetroLink4"
        Me.MetroLink4.Size = New System.Drawing.Size(70, 20)
        Me.MetroLink4.TabIndex = 20
        Me.MetroLink4.Text = "Back"
        Me.MetroLink4.UseSelectable = True
        '
        'MetroLabel1
        '
        Me.MetroLabel1.AutoSize = True
        Me.MetroLabel1.FontSize = MetroFramework.MetroLabelSize.Tall
        Me.MetroLabel1.Location = New System.Drawing.Point(65, 15)
        Me.MetroLabel1.Name = "MetroLabel1"
        Me.MetroLabel1.Size = New System.Drawing.Size(273, 25)
        Me.MetroLabel1.TabIndex = 31
        Me.MetroLabel1.Text = "JalviLin MailChimp Uploader"
        '
        'MyCompany
        '
        '
        '
        '
        Me.MyCompany.CustomButton.Image = Nothing
        Me.MyCompany.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyCompany.CustomButton.Name = ""
        Me.MyCompany.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyCompany.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyCompany.CustomButton.TabIndex = 1
        Me.MyCompany.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyCompany.CustomButton.UseSelectable = True
        Me.MyCompany.CustomButton.Visible = False
        Me.MyCompany.Lines = New String(-1) {}
        Me.MyCompany.Location = New System.Drawing.Point(69, 68)
        Me.MyCompany.MaxLength = 32767
        Me.MyCompany.Name = "MyCompany"
        Me.MyCompany.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyCompany.PromptText = "Enter Company Name"
        Me.MyCompany.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyCompany.SelectedText = ""
        Me.MyCompany.SelectionLength = 0
        Me.MyCompany.SelectionStart = 0
        Me.MyCompany.ShortcutsEnabled = True
        Me.MyCompany.Size = New System.Drawing.Size(173, 23)
        Me.MyCompany.TabIndex = 23
        Me.MyCompany.UseSelectable = True
        Me.MyCompany.WaterMark = "Enter Company Name"
        Me.MyCompany.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyCompany.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyStreet
        '
        '
        '
        '
        Me.MyStreet.CustomButton.Image = Nothing
        Me.MyStreet.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyStreet.CustomButton.Name = ""
        Me.MyStreet.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyStreet.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyStreet.CustomButton.TabIndex = 1
        Me.MyStreet.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyStreet.CustomButton.UseSelectable = True
        Me.MyStreet.CustomButton.Visible = False
        Me.MyStreet.Lines = New String(-1) {}
        Me.MyStreet.Location = New System.Drawing.Point(70, 97)
        Me.MyStreet.MaxLength = 32767
        Me.MyStreet.Name = "MyStreet"
        Me.MyStreet.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyStreet.PromptText = "Enter Street Name"
        Me.MyStreet.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyStreet.SelectedText = ""
        Me.MyStreet.SelectionLength = 0
        Me.MyStreet.SelectionStart = 0
        Me.MyStreet.ShortcutsEnabled = True
        Me.MyStreet.Size = New System.Drawing.Size(173, 23)
        Me.MyStreet.TabIndex = 24
        Me.MyStreet.UseSelectable = True
        Me.MyStreet.WaterMark = "Enter Street Name"
        Me.MyStreet.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyStreet.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyCity
        '
        '
        '
        '
        Me.MyCity.CustomButton.Image = Nothing
        Me.MyCity.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyCity.CustomButton.Name = ""
        Me.MyCity.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyCity.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyCity.CustomButton.TabIndex = 1
        Me.MyCity.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyCity.CustomButton.UseSelectable = True
        Me.MyCity.CustomButton.Visible = False
        Me.MyCity.Lines = New String(-1) {}
        Me.MyCity.Location = New System.Drawing.Point(70, 126)
        Me.MyCity.MaxLength = 32767
        Me.MyCity.Name = "MyCity"
        Me.MyCity.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyCity.PromptText = "Enter City Name"
        Me.MyCity.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyCity.SelectedText = ""
        Me.MyCity.SelectionLength = 0
        Me.MyCity.SelectionStart = 0
        Me.MyCity.ShortcutsEnabled = True
        Me.MyCity.Size = New System.Drawing.Size(173, 23)
        Me.MyCity.TabIndex = 25
        Me.MyCity.UseSelectable = True
        Me.MyCity.WaterMark = "Enter City Name"
        Me.MyCity.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyCity.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyState
        '
        '
        '
        '
        Me.MyState.CustomButton.Image = Nothing
        Me.MyState.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyState.CustomButton.Name = ""
        Me.MyState.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyState.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyState.CustomButton.TabIndex = 1
        Me.MyState.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyState.CustomButton.UseSelectable = True
        Me.MyState.CustomButton.Visible = False
        Me.MyState.Lines = New String(-1) {}
        Me.MyState.Location = New System.Drawing.Point(70, 154)
        Me.MyState.MaxLength = 32767
        Me.MyState.Name = "MyState"
        Me.MyState.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyState.PromptText = "Enter State Name"
        Me.MyState.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyState.SelectedText = ""
        Me.MyState.SelectionLength = 0
        Me.MyState.SelectionStart = 0
        Me.MyState.ShortcutsEnabled = True
        Me.MyState.Size = New System.Drawing.Size(173, 23)
        Me.MyState.TabIndex = 26
        Me.MyState.UseSelectable = True
        Me.MyState.WaterMark = "Enter State Name"
        Me.MyState.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyState.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyZip
        '
        '
        '
        '
        Me.MyZip.CustomButton.Image = Nothing
        Me.MyZip.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyZip.CustomButton.Name = ""
        Me.MyZip.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyZip.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyZip.CustomButton.TabIndex = 1
        Me.MyZip.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyZip.CustomButton.UseSelectable = True
        Me.MyZip.CustomButton.Visible = False
        Me.MyZip.Lines = New String(-1) {}
        Me.MyZip.Location = New System.Drawing.Point(69, 179)
        Me.MyZip.MaxLength = 32767
        Me.MyZip.Name = "MyZip"
        Me.MyZip.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyZip.PromptText = "Enter Postal Code"
        Me.MyZip.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyZip.SelectedText = ""
        Me.MyZip.SelectionLength = 0
        Me.MyZip.SelectionStart = 0
        Me.MyZip.ShortcutsEnabled = True
        Me.MyZip.Size = New System.Drawing.Size(173, 23)
        Me.MyZip.TabIndex = 27
        Me.MyZip.UseSelectable = True
        Me.MyZip.WaterMark = "Enter Postal Code"
        Me.MyZip.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyZip.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyCountry
        '
        '
        '
        '
        Me.MyCountry.CustomButton.Image = Nothing
        Me.MyCountry.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyCountry.CustomButton.Name = ""
        Me.MyCountry.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyCountry.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyCountry.CustomButton.TabIndex = 1
        Me.MyCountry.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyCountry.CustomButton.UseSelectable = True
        Me.MyCountry.CustomButton.Visible = False
        Me.MyCountry.Lines = New String(-1) {}
        Me.MyCountry.Location = New System.Drawing.Point(70, 208)
        Me.MyCountry.MaxLength = 32767
        Me.MyCountry.Name = "MyCountry"
        Me.MyCountry.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyCountry.PromptText = "Enter Country (US)"
        Me.MyCountry.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyCountry.SelectedText = ""
        Me.MyCountry.SelectionLength = 0
        Me.MyCountry.SelectionStart = 0
        Me.MyCountry.ShortcutsEnabled = True
        Me.MyCountry.Size = New System.Drawing.Size(173, 23)
        Me.MyCountry.TabIndex = 28
        Me.MyCountry.UseSelectable = True
        Me.MyCountry.WaterMark = "Enter Country (US)"
        Me.MyCountry.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyCountry.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyFromEmail
        '
        Me.MyFromEmail.BackColor = System.Drawing.SystemColors.Window
        '
        '
        '
        Me.MyFromEmail.CustomButton.Image = Nothing
        Me.MyFromEmail.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyFromEmail.CustomButton.Name = ""
        Me.MyFromEmail.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyFromEmail.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyFromEmail.CustomButton.TabIndex = 1
        Me.MyFromEmail.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyFromEmail.CustomButton.UseSelectable = True
        Me.MyFromEmail.CustomButton.Visible = False
        Me.MyFromEmail.Lines = New String(-1) {}
        Me.MyFromEmail.Location = New System.Drawing.Point(70, 237)
        Me.MyFromEmail.MaxLength = 32767
        Me.MyFromEmail.Name = "MyFromEmail"
        Me.MyFromEmail.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyFromEmail.PromptText = "Enter Email Address"
        Me.MyFromEmail.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyFromEmail.SelectedText = ""
        Me.MyFromEmail.SelectionLength = 0
        Me.MyFromEmail.SelectionStart = 0
        Me.MyFromEmail.ShortcutsEnabled = True
        Me.MyFromEmail.Size = New System.Drawing.Size(173, 23)
        Me.MyFromEmail.TabIndex = 29
        Me.MyFromEmail.UseSelectable = True
        Me.MyFromEmail.WaterMark = "Enter Email Address"
        Me.MyFromEmail.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyFromEmail.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyFromName
        '
        '
        '
        '
        Me.MyFromName.CustomButton.Image = Nothing
        Me.MyFromName.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyFromName.CustomButton.Name = ""
        Me.MyFromName.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyFromName.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyFromName.CustomButton.TabIndex = 1
        Me.MyFromName.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyFromName.CustomButton.UseSelectable = True
        Me.MyFromName.CustomButton.Visible = False
        Me.MyFromName.Lines = New String(-1) {}
        Me.MyFromName.Location = New System.Drawing.Point(69, 266)
        Me.MyFromName.MaxLength = 32767
        Me.MyFromName.Name = "MyFromName"
        Me.MyFromName.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyFromName.PromptText = "Enter From Name"
        Me.MyFromName.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyFromName.SelectedText = ""
        Me.MyFromName.SelectionLength = 0
        Me.MyFromName.SelectionStart = 0
        Me.MyFromName.ShortcutsEnabled = True
        Me.MyFromName.Size = New System.Drawing.Size(173, 23)
        Me.MyFromName.TabIndex = 30
        Me.MyFromName.UseSelectable = True
        Me.MyFromName.WaterMark = "Enter From Name"
        Me.MyFromName.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyFromName.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MySubject
        '
        '
        '
        '
        Me.MySubject.CustomButton.Image = Nothing
        Me.MySubject.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MySubject.CustomButton.Name = ""
        Me.MySubject.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MySubject.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MySubject.CustomButton.TabIndex = 1
        Me.MySubject.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MySubject.CustomButton.UseSelectable = True
        Me.MySubject.CustomButton.Visible = False
        Me.MySubject.Lines = New String(-1) {}
        Me.MySubject.Location = New System.Drawing.Point(70, 295)
        Me.MySubject.MaxLength = 32767
        Me.MySubject.Name = "MySubject"
        Me.MySubject.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MySubject.PromptText = "Enter Subject Name"
        Me.MySubject.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MySubject.SelectedText = ""
        Me.MySubject.SelectionLength = 0
        Me.MySubject.SelectionStart = 0
        Me.MySubject.ShortcutsEnabled = True
        Me.MySubject.Size = New System.Drawing.Size(173, 23)
        Me.MySubject.TabIndex = 31
        Me.MySubject.UseSelectable = True
        Me.MySubject.WaterMark = "Enter Subject Name"
        Me.MySubject.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MySubject.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MyLanguage
        '
        '
        '
        '
        Me.MyLanguage.CustomButton.Image = Nothing
        Me.MyLanguage.CustomButton.Location = New System.Drawing.Point(151, 1)
        Me.MyLanguage.CustomButton.Name = ""
        Me.MyLanguage.CustomButton.Size = New System.Drawing.Size(21, 21)
        Me.MyLanguage.CustomButton.Style = MetroFramework.MetroColorStyle.Blue
        Me.MyLanguage.CustomButton.TabIndex = 1
        Me.MyLanguage.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light
        Me.MyLanguage.CustomButton.UseSelectable = True
        Me.MyLanguage.CustomButton.Visible = False
        Me.MyLanguage.Lines = New String(-1) {}
        Me.MyLanguage.Location = New System.Drawing.Point(69, 324)
        Me.MyLanguage.MaxLength = 32767
        Me.MyLanguage.Name = "MyLanguage"
        Me.MyLanguage.PasswordChar = Global.Microsoft.VisualBasic.ChrW(0)
        Me.MyLanguage.PromptText = "Enter Language (en-us)"
        Me.MyLanguage.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.MyLanguage.SelectedText = ""
        Me.MyLanguage.SelectionLength = 0
        Me.MyLanguage.SelectionStart = 0
        Me.MyLanguage.ShortcutsEnabled = True
        Me.MyLanguage.Size = New System.Drawing.Size(173, 23)
        Me.MyLanguage.TabIndex = 32
        Me.MyLanguage.UseSelectable = True
        Me.MyLanguage.WaterMark = "Enter Language (en-us)"
        Me.MyLanguage.WaterMarkColor = System.Drawing.Color.FromArgb(CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(109, Byte), Integer))
        Me.MyLanguage.WaterMarkFont = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
        '
        'MainScreen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.MetroLabel1)
        Me.Controls.Add(Me.RunImport)
        Me.Controls.Add(Me.NewList)
        Me.Controls.Add(Me.Search)
        Me.Controls.Add(Me.SelectList)
        Me.Controls.Add(Me.MainWindow)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "MainScreen"
        Me.Size = New System.Drawing.Size(1124, 882)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainWindow.ResumeLayout(False)
        Me.MainWindow.PerformLayout()
        Me.Search.ResumeLayout(False)
        Me.Search.PerformLayout()
        Me.SelectList.ResumeLayout(False)
        Me.SelectList.PerformLayout()
        Me.NewList.ResumeLayout(False)
        Me.RunImport.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SelctedContacts As MetroFramework.Controls.MetroLink
    Friend WithEvents SearchContacts As MetroFramework.Controls.MetroLink
    Friend WithEvents AllContacts As MetroFramework.Controls.MetroLink
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GetToken As MetroFramework.Controls.MetroLink
    Friend WithEvents ConstantContactToken As MetroFramework.Controls.MetroTextBox
    Friend WithEvents TokenText As MetroFramework.Drawing.Html.HtmlLabel
    Friend WithEvents SaveToken As MetroFramework.Controls.MetroLink
    Friend WithEvents MainWindow As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Search As System.Windows.Forms.Panel
    Friend WithEvents SelectList As System.Windows.Forms.Panel
    Friend WithEvents MetroLink1 As MetroFramework.Controls.MetroLink
    Friend WithEvents SelectLists As MetroFramework.Controls.MetroLink
    Friend WithEvents CTCTLists As System.Windows.Forms.CheckedListBox
    Friend WithEvents NewList As System.Windows.Forms.Panel
    Friend WithEvents MetroLink7 As MetroFramework.Controls.MetroLink
    Friend WithEvents MetroLink5 As MetroFramework.Controls.MetroLink
    Friend WithEvents MetroLink6 As MetroFramework.Controls.MetroLink
    Friend WithEvents MetroLink2 As MetroFramework.Controls.MetroLink
    Friend WithEvents RunImport As System.Windows.Forms.Panel
    Friend WithEvents MetroLink4 As MetroFramework.Controls.MetroLink
    Friend WithEvents MetroLink3 As MetroFramework.Controls.MetroLink
    Friend WithEvents ListName As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MetroLink8 As MetroFramework.Controls.MetroLink
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents MetroComboBox6 As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents MetroComboBox5 As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents MetroComboBox4 As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents MetroComboBox3 As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MetroComboBox2 As MetroFramework.Controls.MetroComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MetroComboBox1 As MetroFramework.Controls.MetroComboBox
    Friend WithEvents MetroLink9 As MetroFramework.Controls.MetroLink
    Friend WithEvents NumberOfContacts As System.Windows.Forms.Label
    Friend WithEvents ContactsLoading As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SelectEmailAll As System.Windows.Forms.CheckBox
    Friend WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MyFromEmail As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyCountry As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyZip As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyState As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyCity As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyStreet As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyCompany As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyLanguage As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MySubject As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MyFromName As MetroFramework.Controls.MetroTextBox
End Class
