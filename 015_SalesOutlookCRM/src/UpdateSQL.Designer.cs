using MetroFramework.Forms;

namespace SalesOutlookCRM
{
    partial class UpdateSQL
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UpdateSQL));
            this.Chart1Header = new System.Windows.Forms.TextBox();
            this.Chart1SQL = new System.Windows.Forms.TextBox();
            this.Chart2SQL = new System.Windows.Forms.TextBox();
            this.Chart2Header = new System.Windows.Forms.TextBox();
            this.Chart3Header = new System.Windows.Forms.TextBox();
            this.button1 = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.DefaultDashBoard = new MetroFramework.Controls.MetroComboBox();
            this.metroLabel1 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel2 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel3 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel4 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel5 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel6 = new MetroFramework.Controls.MetroLabel();
            this.City = new MetroFramework.Controls.MetroTextBox();
            this.Country = new MetroFramework.Controls.MetroTextBox();
            this.State = new MetroFramework.Controls.MetroTextBox();
            this.CountryLabel = new MetroFramework.Controls.MetroLabel();
            this.StateLabel = new MetroFramework.Controls.MetroLabel();
            this.CityLabel = new MetroFramework.Controls.MetroLabel();
            this.metroLabel10 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel11 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel12 = new MetroFramework.Controls.MetroLabel();
            this.FormWidth = new MetroFramework.Controls.MetroTextBox();
            this.FormHeight = new MetroFramework.Controls.MetroTextBox();
            this.metroLabel13 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel14 = new MetroFramework.Controls.MetroLabel();
            this.Chart3SQL = new System.Windows.Forms.TextBox();
            this.Chart1Type = new System.Windows.Forms.ComboBox();
            this.Chart2Type = new System.Windows.Forms.ComboBox();
            this.Chart3Type = new System.Windows.Forms.ComboBox();
            this.metroLabel15 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel16 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel17 = new MetroFramework.Controls.MetroLabel();
            this.metroLabel18 = new MetroFramework.Controls.MetroLabel();
            this.GraphHeight = new MetroFramework.Controls.MetroTextBox();
            this.metroLabel19 = new MetroFramework.Controls.MetroLabel();
            this.Chart1Palette = new System.Windows.Forms.ComboBox();
            this.metroLabel20 = new MetroFramework.Controls.MetroLabel();
            this.Chart2Palette = new System.Windows.Forms.ComboBox();
            this.metroLabel21 = new MetroFramework.Controls.MetroLabel();
            this.Chart3Palette = new System.Windows.Forms.ComboBox();
            this.metroLabel22 = new MetroFramework.Controls.MetroLabel();
            this.CellBorderStyle = new System.Windows.Forms.ComboBox();
            this.metroLabel23 = new MetroFramework.Controls.MetroLabel();
            this.RefreshInterval = new MetroFramework.Controls.MetroComboBox();
            this.metroLabel24 = new MetroFramework.Controls.MetroLabel();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.metroLabel7 = new MetroFramework.Controls.MetroLabel();
            this.Theme = new MetroFramework.Controls.MetroComboBox();
            this.LoadCheckbox = new MetroFramework.Controls.MetroCheckBox();
            this.SuspendLayout();
            // 
            // Chart1Header
            // 
            this.Chart1Header.Location = new System.Drawing.Point(162, 271);
            this.Chart1Header.Name = "Chart1Header";
            this.Chart1Header.Size = new System.Drawing.Size(202, 20);
            this.Chart1Header.TabIndex = 0;
            this.Chart1Header.MouseHover += new System.EventHandler(this.textBox1_MouseHover);
            // 
            // Chart1SQL
            // 
            this.Chart1SQL.Location = new System.Drawing.Point(162, 297);
            this.Chart1SQL.Multiline = true;
            this.Chart1SQL.Name = "Chart1SQL";
            this.Chart1SQL.Size = new System.Drawing.Size(717, 56);
            this.Chart1SQL.TabIndex = 2;
            this.Chart1SQL.MouseHover += new System.EventHandler(this.textBox2_MouseHover);
            // 
            // Chart2SQL
            // 
            this.Chart2SQL.Location = new System.Drawing.Point(162, 385);
            this.Chart2SQL.Multiline = true;
            this.Chart2SQL.Name = "Chart2SQL";
            this.Chart2SQL.Size = new System.Drawing.Size(721, 54);
            this.Chart2SQL.TabIndex = 6;
            this.Chart2SQL.TextChanged += new System.EventHandler(this.Chart2SQL_TextChanged);
            this.Chart2SQL.MouseHover += new System.EventHandler(this.Chart2SQL_MouseHover);
            // 
            // Chart2Header
            // 
            this.Chart2Header.Location = new System.Drawing.Point(162, 359);
            this.Chart2Header.Name = "Chart2Header";
            this.Chart2Header.Size = new System.Drawing.Size(202, 20);
            this.Chart2Header.TabIndex = 4;
            this.Chart2Header.MouseHover += new System.EventHandler(this.Chart2Header_MouseHover);
            // 
            // Chart3Header
            // 
            this.Chart3Header.Location = new System.Drawing.Point(162, 445);
            this.Chart3Header.Name = "Chart3Header";
            this.Chart3Header.Size = new System.Drawing.Size(202, 20);
            this.Chart3Header.TabIndex = 8;
            this.Chart3Header.MouseHover += new System.EventHandler(this.Chart3Header_MouseHover);
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(308, 531);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(114, 23);
            this.button1.TabIndex = 10;
            this.button1.Text = "Save";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // button2
            // 
            this.button2.Location = new System.Drawing.Point(458, 531);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(114, 23);
            this.button2.TabIndex = 11;
            this.button2.Text = "Cancel";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // DefaultDashBoard
            // 
            this.DefaultDashBoard.FormattingEnabled = true;
            this.DefaultDashBoard.ItemHeight = 23;
            this.DefaultDashBoard.Items.AddRange(new object[] {
            "Recent - 30 days",
            "Recent - 90 days",
            "One Year",
            "All My Items",
            "All Items"});
            this.DefaultDashBoard.Location = new System.Drawing.Point(37, 87);
            this.DefaultDashBoard.Name = "DefaultDashBoard";
            this.DefaultDashBoard.Size = new System.Drawing.Size(149, 29);
            this.DefaultDashBoard.TabIndex = 12;
            this.DefaultDashBoard.UseSelectable = true;
            this.DefaultDashBoard.SelectedIndexChanged += new System.EventHandler(this.DefaultDashBoard_SelectedIndexChanged);
            this.DefaultDashBoard.MouseHover += new System.EventHandler(this.DefaultDashBoard_MouseHover);
            // 
            // metroLabel1
            // 
            this.metroLabel1.AutoSize = true;
            this.metroLabel1.Location = new System.Drawing.Point(37, 64);
            this.metroLabel1.Name = "metroLabel1";
            this.metroLabel1.Size = new System.Drawing.Size(106, 19);
            this.metroLabel1.TabIndex = 13;
            this.metroLabel1.Text = "Default Selection";
            this.metroLabel1.Click += new System.EventHandler(this.metroLabel1_Click);
            // 
            // metroLabel2
            // 
            this.metroLabel2.AutoSize = true;
            this.metroLabel2.Location = new System.Drawing.Point(39, 271);
            this.metroLabel2.Name = "metroLabel2";
            this.metroLabel2.Size = new System.Drawing.Size(98, 19);
            this.metroLabel2.TabIndex = 14;
            this.metroLabel2.Text = "Chart 1 Header";
            // 
            // metroLabel3
            // 
            this.metroLabel3.AutoSize = true;
            this.metroLabel3.Location = new System.Drawing.Point(37, 445);
            this.metroLabel3.Name = "metroLabel3";
            this.metroLabel3.Size = new System.Drawing.Size(100, 19);
            this.metroLabel3.TabIndex = 15;
            this.metroLabel3.Text = "Chart 3 Header";
            // 
            // metroLabel4
            // 
            this.metroLabel4.AutoSize = true;
            this.metroLabel4.Location = new System.Drawing.Point(37, 385);
            this.metroLabel4.Name = "metroLabel4";
            this.metroLabel4.Size = new System.Drawing.Size(81, 19);
            this.metroLabel4.TabIndex = 16;
            this.metroLabel4.Text = "Chart 2 SQL";
            this.metroLabel4.Click += new System.EventHandler(this.metroLabel4_Click);
            // 
            // metroLabel5
            // 
            this.metroLabel5.AutoSize = true;
            this.metroLabel5.Location = new System.Drawing.Point(37, 359);
            this.metroLabel5.Name = "metroLabel5";
            this.metroLabel5.Size = new System.Drawing.Size(100, 19);
            this.metroLabel5.TabIndex = 17;
            this.metroLabel5.Text = "Chart 2 Header";
            // 
            // metroLabel6
            // 
            this.metroLabel6.AutoSize = true;
            this.metroLabel6.Location = new System.Drawing.Point(39, 307);
            this.metroLabel6.Name = "metroLabel6";
            this.metroLabel6.Size = new System.Drawing.Size(79, 19);
            this.metroLabel6.TabIndex = 18;
            this.metroLabel6.Text = "Chart 1 SQL";
            // 
            // City
            // 
            // 
            // 
            // 
            this.City.CustomButton.Image = null;
            this.City.CustomButton.Location = new System.Drawing.Point(162, 1);
            this.City.CustomButton.Name = "";
            this.City.CustomButton.Size = new System.Drawing.Size(21, 21);
            this.City.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.City.CustomButton.TabIndex = 1;
            this.City.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.City.CustomButton.UseSelectable = true;
            this.City.CustomButton.Visible = false;
            this.City.Lines = new string[0];
            this.City.Location = new System.Drawing.Point(434, 87);
            this.City.MaxLength = 32767;
            this.City.Name = "City";
            this.City.PasswordChar = '\0';
            this.City.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.City.SelectedText = "";
            this.City.SelectionLength = 0;
            this.City.SelectionStart = 0;
            this.City.ShortcutsEnabled = true;
            this.City.Size = new System.Drawing.Size(184, 23);
            this.City.TabIndex = 19;
            this.City.UseSelectable = true;
            this.City.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.City.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.City.MouseHover += new System.EventHandler(this.City_MouseHover);
            // 
            // Country
            // 
            // 
            // 
            // 
            this.Country.CustomButton.Image = null;
            this.Country.CustomButton.Location = new System.Drawing.Point(162, 1);
            this.Country.CustomButton.Name = "";
            this.Country.CustomButton.Size = new System.Drawing.Size(21, 21);
            this.Country.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.Country.CustomButton.TabIndex = 1;
            this.Country.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.Country.CustomButton.UseSelectable = true;
            this.Country.CustomButton.Visible = false;
            this.Country.Lines = new string[0];
            this.Country.Location = new System.Drawing.Point(434, 149);
            this.Country.MaxLength = 32767;
            this.Country.Name = "Country";
            this.Country.PasswordChar = '\0';
            this.Country.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.Country.SelectedText = "";
            this.Country.SelectionLength = 0;
            this.Country.SelectionStart = 0;
            this.Country.ShortcutsEnabled = true;
            this.Country.Size = new System.Drawing.Size(184, 23);
            this.Country.TabIndex = 21;
            this.Country.UseSelectable = true;
            this.Country.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.Country.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.Country.MouseHover += new System.EventHandler(this.Country_MouseHover);
            // 
            // State
            // 
            // 
            // 
            // 
            this.State.CustomButton.Image = null;
            this.State.CustomButton.Location = new System.Drawing.Point(162, 1);
            this.State.CustomButton.Name = "";
            this.State.CustomButton.Size = new System.Drawing.Size(21, 21);
            this.State.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.State.CustomButton.TabIndex = 1;
            this.State.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.State.CustomButton.UseSelectable = true;
            this.State.CustomButton.Visible = false;
            this.State.Lines = new string[0];
            this.State.Location = new System.Drawing.Point(434, 120);
            this.State.MaxLength = 32767;
            this.State.Name = "State";
            this.State.PasswordChar = '\0';
            this.State.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.State.SelectedText = "";
            this.State.SelectionLength = 0;
            this.State.SelectionStart = 0;
            this.State.ShortcutsEnabled = true;
            this.State.Size = new System.Drawing.Size(184, 23);
            this.State.TabIndex = 20;
            this.State.UseSelectable = true;
            this.State.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.State.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.State.MouseHover += new System.EventHandler(this.State_MouseHover);
            // 
            // CountryLabel
            // 
            this.CountryLabel.AutoSize = true;
            this.CountryLabel.Location = new System.Drawing.Point(308, 149);
            this.CountryLabel.Name = "CountryLabel";
            this.CountryLabel.Size = new System.Drawing.Size(56, 19);
            this.CountryLabel.TabIndex = 22;
            this.CountryLabel.Text = "Country";
            this.CountryLabel.MouseHover += new System.EventHandler(this.CountryLabel_MouseHover);
            // 
            // StateLabel
            // 
            this.StateLabel.AutoSize = true;
            this.StateLabel.Location = new System.Drawing.Point(308, 120);
            this.StateLabel.Name = "StateLabel";
            this.StateLabel.Size = new System.Drawing.Size(38, 19);
            this.StateLabel.TabIndex = 23;
            this.StateLabel.Text = "State";
            this.StateLabel.MouseHover += new System.EventHandler(this.StateLabel_MouseHover);
            // 
            // CityLabel
            // 
            this.CityLabel.AutoSize = true;
            this.CityLabel.Location = new System.Drawing.Point(308, 87);
            this.CityLabel.Name = "CityLabel";
            this.CityLabel.Size = new System.Drawing.Size(31, 19);
            this.CityLabel.TabIndex = 24;
            this.CityLabel.Text = "City";
            this.CityLabel.MouseHover += new System.EventHandler(this.CityLabel_MouseHover);
            // 
            // metroLabel10
            // 
            this.metroLabel10.AutoSize = true;
            this.metroLabel10.Location = new System.Drawing.Point(308, 60);
            this.metroLabel10.Name = "metroLabel10";
            this.metroLabel10.Size = new System.Drawing.Size(130, 19);
            this.metroLabel10.TabIndex = 25;
            this.metroLabel10.Text = "Weather Information";
            // 
            // metroLabel11
            // 
            this.metroLabel11.AutoSize = true;
            this.metroLabel11.Location = new System.Drawing.Point(13, 197);
            this.metroLabel11.Name = "metroLabel11";
            this.metroLabel11.Size = new System.Drawing.Size(18, 19);
            this.metroLabel11.TabIndex = 29;
            this.metroLabel11.Text = "H";
            this.metroLabel11.Click += new System.EventHandler(this.metroLabel11_Click);
            // 
            // metroLabel12
            // 
            this.metroLabel12.AutoSize = true;
            this.metroLabel12.Location = new System.Drawing.Point(9, 226);
            this.metroLabel12.Name = "metroLabel12";
            this.metroLabel12.Size = new System.Drawing.Size(22, 19);
            this.metroLabel12.TabIndex = 28;
            this.metroLabel12.Text = "W";
            this.metroLabel12.Click += new System.EventHandler(this.metroLabel12_Click);
            // 
            // FormWidth
            // 
            // 
            // 
            // 
            this.FormWidth.CustomButton.Image = null;
            this.FormWidth.CustomButton.Location = new System.Drawing.Point(127, 1);
            this.FormWidth.CustomButton.Name = "";
            this.FormWidth.CustomButton.Size = new System.Drawing.Size(21, 21);
            this.FormWidth.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.FormWidth.CustomButton.TabIndex = 1;
            this.FormWidth.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.FormWidth.CustomButton.UseSelectable = true;
            this.FormWidth.CustomButton.Visible = false;
            this.FormWidth.Lines = new string[] {
        "1211"};
            this.FormWidth.Location = new System.Drawing.Point(37, 226);
            this.FormWidth.MaxLength = 32767;
            this.FormWidth.Name = "FormWidth";
            this.FormWidth.PasswordChar = '\0';
            this.FormWidth.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.FormWidth.SelectedText = "";
            this.FormWidth.SelectionLength = 0;
            this.FormWidth.SelectionStart = 0;
            this.FormWidth.ShortcutsEnabled = true;
            this.FormWidth.Size = new System.Drawing.Size(149, 23);
            this.FormWidth.TabIndex = 27;
            this.FormWidth.Text = "1211";
            this.FormWidth.UseSelectable = true;
            this.FormWidth.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.FormWidth.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.FormWidth.MouseHover += new System.EventHandler(this.FormWidth_MouseHover);
            // 
            // FormHeight
            // 
            // 
            // 
            // 
            this.FormHeight.CustomButton.Image = null;
            this.FormHeight.CustomButton.Location = new System.Drawing.Point(127, 1);
            this.FormHeight.CustomButton.Name = "";
            this.FormHeight.CustomButton.Size = new System.Drawing.Size(21, 21);
            this.FormHeight.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.FormHeight.CustomButton.TabIndex = 1;
            this.FormHeight.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.FormHeight.CustomButton.UseSelectable = true;
            this.FormHeight.CustomButton.Visible = false;
            this.FormHeight.Lines = new string[] {
        "712"};
            this.FormHeight.Location = new System.Drawing.Point(37, 193);
            this.FormHeight.MaxLength = 32767;
            this.FormHeight.Name = "FormHeight";
            this.FormHeight.PasswordChar = '\0';
            this.FormHeight.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.FormHeight.SelectedText = "";
            this.FormHeight.SelectionLength = 0;
            this.FormHeight.SelectionStart = 0;
            this.FormHeight.ShortcutsEnabled = true;
            this.FormHeight.Size = new System.Drawing.Size(149, 23);
            this.FormHeight.TabIndex = 26;
            this.FormHeight.Text = "712";
            this.FormHeight.UseSelectable = true;
            this.FormHeight.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.FormHeight.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.FormHeight.MouseHover += new System.EventHandler(this.FormHeight_MouseHover);
            // 
            // metroLabel13
            // 
            this.metroLabel13.AutoSize = true;
            this.metroLabel13.Location = new System.Drawing.Point(37, 171);
            this.metroLabel13.Name = "metroLabel13";
            this.metroLabel13.Size = new System.Drawing.Size(147, 19);
            this.metroLabel13.TabIndex = 30;
            this.metroLabel13.Text = "Default Application Size";
            this.metroLabel13.Click += new System.EventHandler(this.metroLabel13_Click);
            // 
            // metroLabel14
            // 
            this.metroLabel14.AutoSize = true;
            this.metroLabel14.Location = new System.Drawing.Point(37, 471);
            this.metroLabel14.Name = "metroLabel14";
            this.metroLabel14.Size = new System.Drawing.Size(81, 19);
            this.metroLabel14.TabIndex = 32;
            this.metroLabel14.Text = "Chart 3 SQL";
            // 
            // Chart3SQL
            // 
            this.Chart3SQL.Location = new System.Drawing.Point(162, 471);
            this.Chart3SQL.Multiline = true;
            this.Chart3SQL.Name = "Chart3SQL";
            this.Chart3SQL.Size = new System.Drawing.Size(721, 54);
            this.Chart3SQL.TabIndex = 31;
            this.Chart3SQL.MouseHover += new System.EventHandler(this.Chart3SQL_MouseHover);
            // 
            // Chart1Type
            // 
            this.Chart1Type.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Chart1Type.FormattingEnabled = true;
            this.Chart1Type.Items.AddRange(new object[] {
            "Point",
            "FastPoint",
            "Bubble",
            "Bar",
            "StackedBar",
            "StackedBar100",
            "Column",
            "Pie",
            "Doughnut",
            "Stock",
            "Candelstick",
            "Radar",
            "Polar",
            "ErrorBar",
            "BoxPlot",
            "Renko",
            "ThreeLineBreak",
            "Kagi",
            "PointAndFigure",
            "Funnel",
            "Pyramid"});
            this.Chart1Type.Location = new System.Drawing.Point(471, 269);
            this.Chart1Type.Name = "Chart1Type";
            this.Chart1Type.Size = new System.Drawing.Size(158, 21);
            this.Chart1Type.TabIndex = 33;
            this.Chart1Type.Text = "Funnel";
            this.Chart1Type.MouseHover += new System.EventHandler(this.Chart1Type_MouseHover);
            // 
            // Chart2Type
            // 
            this.Chart2Type.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Chart2Type.FormattingEnabled = true;
            this.Chart2Type.Items.AddRange(new object[] {
            "Point",
            "FastPoint",
            "Bubble",
            "Line",
            "Spline",
            "StepLine",
            "FastLine",
            "Bar",
            "StackedBar",
            "StackedBar100",
            "Column",
            "Pie",
            "Doughnut",
            "Stock",
            "Candelstick",
            "Range",
            "SplineRange",
            "RangeBar",
            "RangeColumn",
            "Radar",
            "Polar",
            "ErrorBar",
            "BoxPlot",
            "Renko",
            "ThreeLineBreak",
            "Kagi",
            "PointAndFigure",
            "Funnel",
            "Pyramid"});
            this.Chart2Type.Location = new System.Drawing.Point(471, 359);
            this.Chart2Type.Name = "Chart2Type";
            this.Chart2Type.Size = new System.Drawing.Size(158, 21);
            this.Chart2Type.TabIndex = 34;
            this.Chart2Type.Text = "StackedColumn";
            this.Chart2Type.MouseHover += new System.EventHandler(this.Chart2Type_MouseHover);
            // 
            // Chart3Type
            // 
            this.Chart3Type.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Chart3Type.FormattingEnabled = true;
            this.Chart3Type.Items.AddRange(new object[] {
            "Point",
            "FastPoint",
            "Bubble",
            "Line",
            "Spline",
            "StepLine",
            "FastLine",
            "Bar",
            "StackedBar",
            "StackedBar100",
            "Column",
            "Pie",
            "Doughnut",
            "Stock",
            "Candelstick",
            "Range",
            "SplineRange",
            "RangeBar",
            "RangeColumn",
            "Radar",
            "Polar",
            "ErrorBar",
            "BoxPlot",
            "Renko",
            "ThreeLineBreak",
            "Kagi",
            "PointAndFigure",
            "Funnel",
            "Pyramid"});
            this.Chart3Type.Location = new System.Drawing.Point(471, 445);
            this.Chart3Type.Name = "Chart3Type";
            this.Chart3Type.Size = new System.Drawing.Size(158, 21);
            this.Chart3Type.TabIndex = 35;
            this.Chart3Type.Text = "Pie";
            this.Chart3Type.MouseHover += new System.EventHandler(this.Chart3Type_MouseHover);
            // 
            // metroLabel15
            // 
            this.metroLabel15.AutoSize = true;
            this.metroLabel15.Location = new System.Drawing.Point(392, 269);
            this.metroLabel15.Name = "metroLabel15";
            this.metroLabel15.Size = new System.Drawing.Size(73, 19);
            this.metroLabel15.TabIndex = 36;
            this.metroLabel15.Text = "Chart Type";
            // 
            // metroLabel16
            // 
            this.metroLabel16.AutoSize = true;
            this.metroLabel16.Location = new System.Drawing.Point(392, 360);
            this.metroLabel16.Name = "metroLabel16";
            this.metroLabel16.Size = new System.Drawing.Size(73, 19);
            this.metroLabel16.TabIndex = 37;
            this.metroLabel16.Text = "Chart Type";
            // 
            // metroLabel17
            // 
            this.metroLabel17.AutoSize = true;
            this.metroLabel17.Location = new System.Drawing.Point(392, 445);
            this.metroLabel17.Name = "metroLabel17";
            this.metroLabel17.Size = new System.Drawing.Size(73, 19);
            this.metroLabel17.TabIndex = 38;
            this.metroLabel17.Text = "Chart Type";
            this.metroLabel17.Click += new System.EventHandler(this.metroLabel17_Click);
            // 
            // metroLabel18
            // 
            this.metroLabel18.AutoSize = true;
            this.metroLabel18.Location = new System.Drawing.Point(39, 124);
            this.metroLabel18.Name = "metroLabel18";
            this.metroLabel18.Size = new System.Drawing.Size(87, 19);
            this.metroLabel18.TabIndex = 40;
            this.metroLabel18.Text = "Graph Height";
            this.metroLabel18.Visible = false;
            // 
            // GraphHeight
            // 
            // 
            // 
            // 
            this.GraphHeight.CustomButton.Image = null;
            this.GraphHeight.CustomButton.Location = new System.Drawing.Point(127, 1);
            this.GraphHeight.CustomButton.Name = "";
            this.GraphHeight.CustomButton.Size = new System.Drawing.Size(21, 21);
            this.GraphHeight.CustomButton.Style = MetroFramework.MetroColorStyle.Blue;
            this.GraphHeight.CustomButton.TabIndex = 1;
            this.GraphHeight.CustomButton.Theme = MetroFramework.MetroThemeStyle.Light;
            this.GraphHeight.CustomButton.UseSelectable = true;
            this.GraphHeight.CustomButton.Visible = false;
            this.GraphHeight.Lines = new string[] {
        "247"};
            this.GraphHeight.Location = new System.Drawing.Point(39, 143);
            this.GraphHeight.MaxLength = 32767;
            this.GraphHeight.Name = "GraphHeight";
            this.GraphHeight.PasswordChar = '\0';
            this.GraphHeight.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.GraphHeight.SelectedText = "";
            this.GraphHeight.SelectionLength = 0;
            this.GraphHeight.SelectionStart = 0;
            this.GraphHeight.ShortcutsEnabled = true;
            this.GraphHeight.Size = new System.Drawing.Size(149, 23);
            this.GraphHeight.TabIndex = 39;
            this.GraphHeight.Text = "247";
            this.GraphHeight.UseSelectable = true;
            this.GraphHeight.Visible = false;
            this.GraphHeight.WaterMarkColor = System.Drawing.Color.FromArgb(((int)(((byte)(109)))), ((int)(((byte)(109)))), ((int)(((byte)(109)))));
            this.GraphHeight.WaterMarkFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            // 
            // metroLabel19
            // 
            this.metroLabel19.AutoSize = true;
            this.metroLabel19.Location = new System.Drawing.Point(661, 267);
            this.metroLabel19.Name = "metroLabel19";
            this.metroLabel19.Size = new System.Drawing.Size(48, 19);
            this.metroLabel19.TabIndex = 42;
            this.metroLabel19.Text = "Palette";
            // 
            // Chart1Palette
            // 
            this.Chart1Palette.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Chart1Palette.FormattingEnabled = true;
            this.Chart1Palette.Items.AddRange(new object[] {
            "Berry",
            "Bright",
            "BrightPastel",
            "Chocolate",
            "EarthTones",
            "Excel",
            "Fire",
            "GrayScale",
            "Light",
            "Pastel",
            "SeaGreen",
            "SemiTransparent"});
            this.Chart1Palette.Location = new System.Drawing.Point(715, 267);
            this.Chart1Palette.Name = "Chart1Palette";
            this.Chart1Palette.Size = new System.Drawing.Size(158, 21);
            this.Chart1Palette.TabIndex = 41;
            this.Chart1Palette.Text = "BrightPastel";
            this.Chart1Palette.SelectedIndexChanged += new System.EventHandler(this.Chart1Palette_SelectedIndexChanged);
            this.Chart1Palette.MouseHover += new System.EventHandler(this.Chart1Palette_MouseHover);
            // 
            // metroLabel20
            // 
            this.metroLabel20.AutoSize = true;
            this.metroLabel20.Location = new System.Drawing.Point(661, 361);
            this.metroLabel20.Name = "metroLabel20";
            this.metroLabel20.Size = new System.Drawing.Size(48, 19);
            this.metroLabel20.TabIndex = 44;
            this.metroLabel20.Text = "Palette";
            // 
            // Chart2Palette
            // 
            this.Chart2Palette.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Chart2Palette.FormattingEnabled = true;
            this.Chart2Palette.Items.AddRange(new object[] {
            "Berry",
            "Bright",
            "BrightPastel",
            "Chocolate",
            "EarthTones",
            "Excel",
            "Fire",
            "GrayScale",
            "Light",
            "Pastel",
            "SeaGreen",
            "SemiTransparent"});
            this.Chart2Palette.Location = new System.Drawing.Point(715, 361);
            this.Chart2Palette.Name = "Chart2Palette";
            this.Chart2Palette.Size = new System.Drawing.Size(158, 21);
            this.Chart2Palette.TabIndex = 43;
            this.Chart2Palette.Text = "Fire";
            this.Chart2Palette.MouseHover += new System.EventHandler(this.Chart2Palette_MouseHover);
            // 
            // metroLabel21
            // 
            this.metroLabel21.AutoSize = true;
            this.metroLabel21.Location = new System.Drawing.Point(667, 445);
            this.metroLabel21.Name = "metroLabel21";
            this.metroLabel21.Size = new System.Drawing.Size(48, 19);
            this.metroLabel21.TabIndex = 46;
            this.metroLabel21.Text = "Palette";
            // 
            // Chart3Palette
            // 
            this.Chart3Palette.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.Chart3Palette.FormattingEnabled = true;
            this.Chart3Palette.Items.AddRange(new object[] {
            "Berry",
            "Bright",
            "BrightPastel",
            "Chocolate",
            "EarthTones",
            "Excel",
            "Fire",
            "GrayScale",
            "Light",
            "Pastel",
            "SeaGreen",
            "SemiTransparent"});
            this.Chart3Palette.Location = new System.Drawing.Point(721, 445);
            this.Chart3Palette.Name = "Chart3Palette";
            this.Chart3Palette.Size = new System.Drawing.Size(158, 21);
            this.Chart3Palette.TabIndex = 45;
            this.Chart3Palette.Text = "SemiTransparent";
            this.Chart3Palette.MouseHover += new System.EventHandler(this.Chart3Palette_MouseHover);
            // 
            // metroLabel22
            // 
            this.metroLabel22.AutoSize = true;
            this.metroLabel22.Location = new System.Drawing.Point(308, 208);
            this.metroLabel22.Name = "metroLabel22";
            this.metroLabel22.Size = new System.Drawing.Size(107, 19);
            this.metroLabel22.TabIndex = 48;
            this.metroLabel22.Text = "Cell Border Style";
            // 
            // CellBorderStyle
            // 
            this.CellBorderStyle.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.CellBorderStyle.FormattingEnabled = true;
            this.CellBorderStyle.Items.AddRange(new object[] {
            "Single",
            "Raised",
            "Sunken",
            "None",
            "SingleVertical",
            "RaisedVertical",
            "SunkenVertical",
            "SingleHorizontal",
            "RaisedHorizontal",
            "SunkenHorizontal"});
            this.CellBorderStyle.Location = new System.Drawing.Point(434, 206);
            this.CellBorderStyle.Name = "CellBorderStyle";
            this.CellBorderStyle.Size = new System.Drawing.Size(158, 21);
            this.CellBorderStyle.TabIndex = 47;
            this.CellBorderStyle.Text = "Single";
            this.CellBorderStyle.SelectedIndexChanged += new System.EventHandler(this.CellBorderStyle_SelectedIndexChanged);
            this.CellBorderStyle.MouseHover += new System.EventHandler(this.CellBorderStyle_MouseHover);
            // 
            // metroLabel23
            // 
            this.metroLabel23.AutoSize = true;
            this.metroLabel23.Location = new System.Drawing.Point(645, 87);
            this.metroLabel23.Name = "metroLabel23";
            this.metroLabel23.Size = new System.Drawing.Size(162, 19);
            this.metroLabel23.TabIndex = 50;
            this.metroLabel23.Text = "Refresh Interval in Minutes";
            // 
            // RefreshInterval
            // 
            this.RefreshInterval.FormattingEnabled = true;
            this.RefreshInterval.ItemHeight = 23;
            this.RefreshInterval.Items.AddRange(new object[] {
            "0",
            "1",
            "5",
            "10",
            "15",
            "20",
            "30",
            "45",
            "60",
            "90",
            "120",
            "240",
            "360",
            "1000"});
            this.RefreshInterval.Location = new System.Drawing.Point(645, 110);
            this.RefreshInterval.Name = "RefreshInterval";
            this.RefreshInterval.Size = new System.Drawing.Size(149, 29);
            this.RefreshInterval.TabIndex = 49;
            this.RefreshInterval.UseSelectable = true;
            this.RefreshInterval.SelectedIndexChanged += new System.EventHandler(this.RefreshInterval_SelectedIndexChanged);
            this.RefreshInterval.MouseHover += new System.EventHandler(this.RefreshInterval_MouseHover);
            // 
            // metroLabel24
            // 
            this.metroLabel24.AutoSize = true;
            this.metroLabel24.Location = new System.Drawing.Point(251, 28);
            this.metroLabel24.Name = "metroLabel24";
            this.metroLabel24.Size = new System.Drawing.Size(87, 19);
            this.metroLabel24.TabIndex = 52;
            this.metroLabel24.Text = "Ver. 03242021";
            // 
            // metroLabel7
            // 
            this.metroLabel7.AutoSize = true;
            this.metroLabel7.Location = new System.Drawing.Point(645, 153);
            this.metroLabel7.Name = "metroLabel7";
            this.metroLabel7.Size = new System.Drawing.Size(49, 19);
            this.metroLabel7.TabIndex = 54;
            this.metroLabel7.Text = "Theme";
            // 
            // Theme
            // 
            this.Theme.FormattingEnabled = true;
            this.Theme.ItemHeight = 23;
            this.Theme.Items.AddRange(new object[] {
            "Light",
            "Dark"});
            this.Theme.Location = new System.Drawing.Point(645, 176);
            this.Theme.Name = "Theme";
            this.Theme.Size = new System.Drawing.Size(149, 29);
            this.Theme.TabIndex = 53;
            this.Theme.UseSelectable = true;
            this.Theme.SelectedIndexChanged += new System.EventHandler(this.Theme_SelectedIndexChanged);
            // 
            // LoadCheckbox
            // 
            this.LoadCheckbox.AutoSize = true;
            this.LoadCheckbox.Checked = true;
            this.LoadCheckbox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.LoadCheckbox.Location = new System.Drawing.Point(645, 226);
            this.LoadCheckbox.Name = "LoadCheckbox";
            this.LoadCheckbox.Size = new System.Drawing.Size(171, 15);
            this.LoadCheckbox.TabIndex = 55;
            this.LoadCheckbox.Text = "Load when Starting Outlook";
            this.LoadCheckbox.UseSelectable = true;
            this.LoadCheckbox.CheckedChanged += new System.EventHandler(this.metroCheckBox1_CheckedChanged);
            // 
            // UpdateSQL
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(896, 568);
            this.Controls.Add(this.LoadCheckbox);
            this.Controls.Add(this.metroLabel7);
            this.Controls.Add(this.Theme);
            this.Controls.Add(this.metroLabel24);
            this.Controls.Add(this.metroLabel23);
            this.Controls.Add(this.RefreshInterval);
            this.Controls.Add(this.metroLabel22);
            this.Controls.Add(this.CellBorderStyle);
            this.Controls.Add(this.metroLabel21);
            this.Controls.Add(this.Chart3Palette);
            this.Controls.Add(this.metroLabel20);
            this.Controls.Add(this.Chart2Palette);
            this.Controls.Add(this.metroLabel19);
            this.Controls.Add(this.Chart1Palette);
            this.Controls.Add(this.metroLabel18);
            this.Controls.Add(this.GraphHeight);
            this.Controls.Add(this.metroLabel17);
            this.Controls.Add(this.metroLabel16);
            this.Controls.Add(this.metroLabel15);
            this.Controls.Add(this.Chart3Type);
            this.Controls.Add(this.Chart2Type);
            this.Controls.Add(this.Chart1Type);
            this.Controls.Add(this.metroLabel14);
            this.Controls.Add(this.Chart3SQL);
            this.Controls.Add(this.metroLabel13);
            this.Controls.Add(this.metroLabel11);
            this.Controls.Add(this.metroLabel12);
            this.Controls.Add(this.FormWidth);
            this.Controls.Add(this.FormHeight);
            this.Controls.Add(this.metroLabel10);
            this.Controls.Add(this.CityLabel);
            this.Controls.Add(this.StateLabel);
            this.Controls.Add(this.CountryLabel);
            this.Controls.Add(this.State);
            this.Controls.Add(this.Country);
            this.Controls.Add(this.City);
            this.Controls.Add(this.metroLabel6);
            this.Controls.Add(this.metroLabel5);
            this.Controls.Add(this.metroLabel4);
            this.Controls.Add(this.metroLabel3);
            this.Controls.Add(this.metroLabel2);
            this.Controls.Add(this.metroLabel1);
            this.Controls.Add(this.DefaultDashBoard);
            this.Controls.Add(this.button2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.Chart3Header);
            this.Controls.Add(this.Chart2SQL);
            this.Controls.Add(this.Chart2Header);
            this.Controls.Add(this.Chart1SQL);
            this.Controls.Add(this.Chart1Header);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "UpdateSQL";
            this.Text = "Dashboard Settings";
            this.Load += new System.EventHandler(this.UpdateSQL_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
