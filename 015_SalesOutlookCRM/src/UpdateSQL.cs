/*
 * Loads the dashboard settings for the current Windows user from the registry into the form's
 * controls, lets the user edit them, and writes them back when Save is clicked. The constructor
 * reads three keys: the user name from an Outlook options key, the startup flag from a second
 * options key, and all other settings from SOFTWARE\SalesOutlook. Where the stored chart query is
 * empty, it builds a default query filtered on that user name. Save writes every control's text
 * back as a string value, turns the dashboard label into a numeric code, writes the startup flag
 * and closes the form, while Cancel closes without writing. The mouse-hover handlers all share one
 * tooltip to show help text.
 */
using MetroFramework.Forms;
using Microsoft.Win32;
using System;
using System.Windows.Forms;

namespace SalesOutlookCRM
{
    public partial class UpdateSQL : MetroForm
    {
        /// <summary>
        /// These controls are created and placed by InitializeComponent. Each header box is saved
        /// under a "ChartNTitle" value, not under its own field name.
        /// </summary>
        private TextBox Chart1Header;
        /// <summary>
        /// Holds the chart 1 query text, saved under Chart1SQL. An empty stored value is replaced
        /// at load time by a default query built from the user name.
        /// </summary>
        private TextBox Chart1SQL;
        private TextBox Chart2SQL;
        private TextBox Chart2Header;
        private TextBox Chart3Header;
        private Button button1;
        private Button button2;
        /// <summary>
        /// Shows one of five fixed labels, but the registry stores a numeric code instead. The
        /// constructor and button1_Click each translate between the label and the code, and the two
        /// translations must stay in step.
        /// </summary>
        private MetroFramework.Controls.MetroComboBox DefaultDashBoard;
        private MetroFramework.Controls.MetroLabel metroLabel1;
        private MetroFramework.Controls.MetroLabel metroLabel2;
        private MetroFramework.Controls.MetroLabel metroLabel3;
        private MetroFramework.Controls.MetroLabel metroLabel4;
        private MetroFramework.Controls.MetroLabel metroLabel5;
        private MetroFramework.Controls.MetroLabel metroLabel6;
        private MetroFramework.Controls.MetroTextBox City;
        private MetroFramework.Controls.MetroTextBox Country;
        private MetroFramework.Controls.MetroTextBox State;
        private MetroFramework.Controls.MetroLabel CountryLabel;
        private MetroFramework.Controls.MetroLabel StateLabel;
        private MetroFramework.Controls.MetroLabel CityLabel;
        private MetroFramework.Controls.MetroLabel metroLabel10;
        private MetroFramework.Controls.MetroLabel metroLabel11;
        private MetroFramework.Controls.MetroLabel metroLabel12;
        /// <summary>
        /// Free text that is never checked as a number here; it is saved as a string value just as
        /// typed.
        /// </summary>
        private MetroFramework.Controls.MetroTextBox FormWidth;
        private MetroFramework.Controls.MetroTextBox FormHeight;
        private MetroFramework.Controls.MetroLabel metroLabel13;
        private MetroFramework.Controls.MetroLabel metroLabel14;
        private TextBox Chart3SQL;
        private ComboBox Chart1Type;
        private ComboBox Chart2Type;
        private ComboBox Chart3Type;
        private MetroFramework.Controls.MetroLabel metroLabel15;
        private MetroFramework.Controls.MetroLabel metroLabel16;
        private MetroFramework.Controls.MetroLabel metroLabel17;
        private MetroFramework.Controls.MetroLabel metroLabel18;
        /// <summary>
        /// Hidden by the designer and not filled in by the constructor, so it keeps the designer
        /// text "247" unless set elsewhere, and button1_Click saves that text.
        /// </summary>
        private MetroFramework.Controls.MetroTextBox GraphHeight;
        private MetroFramework.Controls.MetroLabel metroLabel19;
        private ComboBox Chart1Palette;
        private MetroFramework.Controls.MetroLabel metroLabel20;
        private ComboBox Chart2Palette;
        private MetroFramework.Controls.MetroLabel metroLabel21;
        private ComboBox Chart3Palette;
        private MetroFramework.Controls.MetroLabel metroLabel22;
        private ComboBox CellBorderStyle;
        private MetroFramework.Controls.MetroLabel metroLabel23;
        /// <summary>
        /// The list items are minute counts in text form; whatever text the box shows is saved as
        /// is.
        /// </summary>
        private MetroFramework.Controls.MetroComboBox RefreshInterval;
        private MetroFramework.Controls.MetroLabel metroLabel24;
        /// <summary>
        /// One tooltip is shared by every hover handler, so each hover sets its delays again and
        /// binds text for a single control.
        /// </summary>
        private ToolTip toolTip1;
        private MetroFramework.Controls.MetroLabel metroLabel7;
        private MetroFramework.Controls.MetroComboBox Theme;
        /// <summary>
        /// Mirrors the LoadCRMAtStartup flag, which is "1" or "0". The flag is read in the
        /// constructor and written only by button1_Click.
        /// </summary>
        private MetroFramework.Controls.MetroCheckBox LoadCheckbox;
        /// <summary>
        /// Fills the controls from the registry. Steps that fail are caught and skipped, so a
        /// missing or bad value leaves that control, and usually the ones after it, at their
        /// designer text.
        /// </summary>
        public UpdateSQL()
        {
            // Must run first, because every step below assigns to controls that
            // InitializeComponent creates.
            this.InitializeComponent();

            // The user name is kept under the Outlook options key, the startup flag under the
            // launcher's (JalviLin) options key. The other settings live under SOFTWARE\SalesOutlook.
            RegistryKey rk = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            // OpenSubKey returns null when the key is absent, and this call is outside any try, so
            // the key must exist before the form can be built.
            string userName = rk.GetValue("UserName", "").ToString();
            // Doubling single quotes lets the name sit inside the quoted SQL literals below. For
            // example, O'Neil becomes O''Neil, and the query text reads '...O''Neil'.
            userName = userName.Replace("'", "''");
            // CreateSubKey opens the key and creates it if it is missing. With no LoadCRMAtStartup
            // value, the default "1" leaves the box checked.
            string strauto = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\JalviLin").GetValue("LoadCRMAtStartup", "1").ToString();
            if (strauto == "1")
            {
                LoadCheckbox.Checked = true;
            }
            else
            {
                LoadCheckbox.Checked = false;
            }
            
            // Opened read-only. If this key is missing, rk is null, and the first GetValue in the
            // try below throws, which skips every value load.
            rk = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\SalesOutlook");
           
            // A throw on any line jumps to the empty catch, so the remaining controls keep their
            // designer text. For example, a failure on the Theme line leaves City, the charts and
            // the sizes all unset from the registry.
            try
            {
                
                
                Theme.Text = rk.GetValue("Theme", "Light").ToString();
                City.Text = rk.GetValue("City", "").ToString();
                State.Text = rk.GetValue("State", "").ToString();
                Country.Text = rk.GetValue("Country", "").ToString();
                // These fallback numbers match the designer's initial text, so a missing value and
                // a failed load both show 712 by 1211.
                FormHeight.Text = rk.GetValue("FormHeight", "712").ToString();
                FormWidth.Text = rk.GetValue("FormWidth", "1211").ToString();
                Chart1Palette.Text = rk.GetValue("Chart1Palette", "BrightPastel").ToString();
                Chart2Palette.Text = rk.GetValue("Chart2Palette", "Fire").ToString();
                Chart3Palette.Text = rk.GetValue("Chart3Palette", "SemiTransparent").ToString();
                Chart1Type.Text = rk.GetValue("Chart1Type", "Funnel").ToString();
                // "StackedColumn" is not in Chart2Type's item list. The combo keeps its default
                // drop-down style, so the text still shows and is saved back as is.
                Chart2Type.Text = rk.GetValue("Chart2Type", "StackedColumn").ToString();
                Chart3Type.Text = rk.GetValue("Chart3Type", "Pie").ToString();
                CellBorderStyle.Text = rk.GetValue("CellBorderStyle", "Single").ToString();
                RefreshInterval.Text = rk.GetValue("RefreshInterval", "5").ToString();
                Chart1Header.Text = rk.GetValue("Chart1Title", "Forcast Funnel-Next 30 days").ToString();
                // The stored query is read once to test for emptiness and once more to show it.
                // Either a missing value or an empty string triggers the default.
                string starter = rk.GetValue("Chart1SQL", "").ToString();
                Chart1SQL.Text = rk.GetValue("Chart1SQL", "").ToString();
                if (starter == "")
                {
                    // Sums TotalPurchase by Probability for opportunities closing within the next
                    // 30 days that belong to this user. With user O'Neil, the filter reads
                    // [Account Manager] = 'O''Neil'.
                    Chart1SQL.Text = "SELECT Probability, SUM(TotalPurchase) AS Expr1001 FROM Opportunities WHERE ([Expected Close Date] >= NOW()) AND ([Expected Close Date] <= NOW() + 30) AND [Account Manager] = '"+ userName +"' GROUP BY Probability";
                }
                string starter1 = rk.GetValue("Chart2SQL", "").ToString();
                Chart2SQL.Text = rk.GetValue("Chart2SQL", "").ToString();
                Chart2Header.Text = rk.GetValue("Chart2Title", "Sales Performance").ToString();
                if (starter1 == "")
                {
                    // Builds a label from quarter, year and status, and totals purchases per label
                    // for this user's opportunities closing from 90 days ago on. In C# source,
                    // "\\," becomes a backslash before the comma in the SQL text.
                    Chart2SQL.Text = "SELECT  'Q' + Format([Expected Close Date], 'q\\,yyyy') + ' ' + [Opportunity Status] AS ShowMonth, SUM(TotalPurchase) AS ShowTotal FROM  Opportunities WHERE ([Expected Close Date] >= NOW() - 90 AND [Account Manager] = '" + userName +"') GROUP BY Format([Expected Close Date], 'yyyy\\,q'), [Opportunity Status], 'Q' + Format([Expected Close Date], 'q\\,yyyy') + ' ' + [Opportunity Status]";
                }
                
                Chart3Header.Text = rk.GetValue("Chart3Title", "Percent to Close-Next 30 Days").ToString();
                string starter3 = "";
                // A failure on this pair of lines is caught here, which leaves starter3 as "" so
                // the default chart 3 query still applies.
                try
                {
                    starter3 = rk.GetValue("Chart3SQL", "").ToString();
                    Chart3SQL.Text = rk.GetValue("Chart3SQL", "").ToString();
                    
                }catch
                {

                }
                if (starter3 == "")
                {
                    // Uses the same query text as the chart 1 default.
                    Chart3SQL.Text = "SELECT Probability, SUM(TotalPurchase) AS Expr1001 FROM Opportunities WHERE ([Expected Close Date] >= NOW()) AND ([Expected Close Date] <= NOW() + 30) AND [Account Manager] = '" + userName + "' GROUP BY Probability";
                }
                
            }
            catch
            {

            }
            // This read has its own try, because rk can be null here after the block above
            // swallowed the failure. In that case dashB stays "".
            string dashB = "";
            try
            {
                dashB = rk.GetValue("DashBoardDefault", "30").ToString();
            }
            catch
            {

            }
            // An empty or unreadable value falls back to the 30-day code.
            if (dashB == "")
            {
                dashB = "30";
            }
            try
            {
                // Translates the stored code into the combo label, which is the reverse of the
                // mapping in button1_Click. A code outside the five cases, such as "60", matches
                // nothing and leaves the combo text blank.
                switch (dashB)
                {
                    case "30":

                        DefaultDashBoard.Text = "Recent - 30 days";
                        break;
                    case "90":

                        DefaultDashBoard.Text = "Recent - 90 days";
                        break;
                    case "365":

                        DefaultDashBoard.Text = "One Year";
                        break;
                    case "400":

                        DefaultDashBoard.Text = "All My Items";
                        break;
                    case "0":

                        DefaultDashBoard.Text = "All Items";
                        break;
                    
                }
            }catch
            {

            }
            
        }
       
        /// <summary>
        /// Closes without writing anything, so edits made on the form are discarded.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        private void UpdateSQL_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Saves every setting and then closes. The main SetValue run comes first, then the
        /// dashboard code, then the startup flag.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            
            // OpenSubKey with writable set returns null when the key is absent, and these SetValue
            // calls are outside the try, so SOFTWARE\SalesOutlook must already exist. The key is
            // read through the 32-bit registry view.
            RegistryKey rk = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32).OpenSubKey(@"SOFTWARE\SalesOutlook", true);
            // Every value is written as a string, numbers included, such as FormHeight "712" or
            // RefreshInterval "5", so any reader must parse them.
            rk.SetValue("Chart1Title", Chart1Header.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart1SQL", Chart1SQL.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart2SQL", Chart2SQL.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart3SQL", Chart3SQL.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart2Title", Chart2Header.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart3Title", Chart3Header.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("City", City.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("State", State.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Country", Country.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("FormHeight", FormHeight.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("FormWidth", FormWidth.Text, Microsoft.Win32.RegistryValueKind.String);
            // The constructor never reads this value back; it is written from the hidden box.
            rk.SetValue("GraphHeight", GraphHeight.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart1Palette", Chart1Palette.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart2Palette", Chart2Palette.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart3Palette", Chart3Palette.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart1Type", Chart1Type.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart2Type", Chart2Type.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Chart3Type", Chart3Type.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("CellBorderStyle", CellBorderStyle.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("RefreshInterval", RefreshInterval.Text, Microsoft.Win32.RegistryValueKind.String);
            rk.SetValue("Theme", Theme.Text, Microsoft.Win32.RegistryValueKind.String);
            // Covers only the dashboard code and the startup flag. A failure here is swallowed,
            // and the form still closes after writes that may be partial.
            try
            {
                // Translates the label back into the code that the constructor maps. Text matching
                // no case, such as an empty or hand-typed combo, writes nothing, so the previous
                // DashBoardDefault is kept.
                switch (DefaultDashBoard.Text)
                {
                    case "Recent - 30 days":

                        rk.SetValue("DashBoardDefault", "30", Microsoft.Win32.RegistryValueKind.String);
                        break;
                    case "Recent - 90 days" :
                        
                        rk.SetValue("DashBoardDefault", "90", Microsoft.Win32.RegistryValueKind.String);
                        break;
                    case "One Year":

                        rk.SetValue("DashBoardDefault", "365", Microsoft.Win32.RegistryValueKind.String);
                        break;
                    case "All My Items":

                        rk.SetValue("DashBoardDefault", "400", Microsoft.Win32.RegistryValueKind.String);
                        break;
                    case "All Items":

                        rk.SetValue("DashBoardDefault", "0", Microsoft.Win32.RegistryValueKind.String);
                        break;
                    
                }
                // Only the startup flag lives under the JalviLin options key, where 014's launcher
                // reads it. It is opened writable here, after the dashboard default has been written.
                rk = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32).CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\JalviLin");
                // Writes "1" or "0", the same pair the constructor tests for, with "1" as the
                // default when the value is absent.
                if (LoadCheckbox.Checked == true)
                {
                    rk.SetValue("LoadCRMAtStartup", "1", Microsoft.Win32.RegistryValueKind.String);
                }
                else
                {
                    rk.SetValue("LoadCRMAtStartup", "0", Microsoft.Win32.RegistryValueKind.String);
                }
            }
            catch
            {

            }


            // Runs whether or not the try above failed, so Save always closes the form.
            this.Close();

        }

        private void metroLabel4_Click(object sender, EventArgs e)
        {

        }

        private void metroLabel9_Click(object sender, EventArgs e)
        {

        }

        private void metroComboBox4_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Subscribed in InitializeComponent, so removing this empty method means removing that
        /// subscription too. A selection change has no effect until Save.
        /// </summary>
        private void DefaultDashBoard_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        private void metroLabel1_Click(object sender, EventArgs e)
        {

        }

        private void metroLabel13_Click(object sender, EventArgs e)
        {

        }

        private void metroLabel11_Click(object sender, EventArgs e)
        {

        }

        private void metroLabel12_Click(object sender, EventArgs e)
        {

        }

        private void metroLabel17_Click(object sender, EventArgs e)
        {

        }

        private void Chart1Palette_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        private void button3_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Every hover handler below follows this pattern: it resets the shared tooltip's settings
        /// and binds one help string to its own control.
        /// </summary>
        private void DefaultDashBoard_MouseHover(object sender, EventArgs e)
        {

            // Whatever the toggle does, the next line leaves IsBalloon true on every hover.
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            // The values are in milliseconds: the tip stays visible for 5 seconds, appears after 1
            // second, and reappears after half a second when moving between controls.
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.DefaultDashBoard, "Select the Default Value when loading this form.");
        }

        private void FormHeight_MouseHover(object sender, EventArgs e)
        {

            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.FormHeight, "Select the Default Height of this form.");
        }

        private void FormWidth_MouseHover(object sender, EventArgs e)
        {

            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.FormWidth, "Select the Default Width of the form.");
        }

        /// <summary>
        /// Wired to Chart1Header in InitializeComponent despite its name.
        /// </summary>
        private void textBox1_MouseHover(object sender, EventArgs e)
        {

            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart1Header, "Enter the Chart 1 Title.");
        }

        private void Chart2Header_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart2Header, "Enter the Chart 2 Title.");
        }

        private void Chart3Header_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart3Header, "Enter the Chart 3 Title.");
        }

        private void Chart1Type_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart1Type, "Enter the Chart 1 Graph Type.");
        }

        private void Chart2Type_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart2Type, "Enter the Chart 2 Graph Type.");
        }

        private void Chart3Type_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart3Type, "Enter the Chart 3 Graph Type.");
        }

        private void Chart1Palette_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart1Palette, "Enter the Chart 1 Palette Color Scheme.");
        }

        private void Chart2Palette_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart2Palette, "Enter the Chart 2 Palette Color Scheme.");
        }

        private void Chart3Palette_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart3Palette, "Enter the Chart 3 Palette Color Scheme.");
        }

        /// <summary>
        /// Wired to Chart1SQL in InitializeComponent.
        /// </summary>
        private void textBox2_MouseHover(object sender, EventArgs e)
        {

            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart1SQL, "Enter the Chart 1 SQL Statement, both points need to be numbers.");

        }

        private void Chart3SQL_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.Chart3SQL, "Enter the Chart 3 SQL Statement, both points need to be numbers.");
        }

        private void Chart2SQL_TextChanged(object sender, EventArgs e)
        {

        }

        private void Chart2SQL_MouseHover(object sender, EventArgs e)
        {

            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            // Unlike charts 1 and 3, this hint asks for a text X value, which matches the label
            // column in the chart 2 default query.
            this.toolTip1.SetToolTip(this.Chart2SQL, "Enter the Chart 2 SQL Statement, X is text and Y is a number.");
        }

        private void CellBorderStyle_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.CellBorderStyle, "Enter the value for the grid lines.");
        }

        private void RefreshInterval_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.RefreshInterval, "Enter how often the grids refresh");
        }

        private void City_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.City, "Enter the City to diplay the weather for.");
        }

        private void State_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.State, "Enter the State to diplay the weather for.");
        }

        private void Country_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            // The label handler below attaches the same text, so hovering either the box or its
            // label shows this hint.
            this.toolTip1.SetToolTip(this.Country, "Enter the Coutry if the City is not in the US. You can leave it blank for the US cities.");
        }

        /// <summary>
        /// The label handlers give the City, State and Country labels the same hints as their text
        /// boxes.
        /// </summary>
        private void CityLabel_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.CityLabel, "Enter the City to diplay the weather for.");
        }

        private void StateLabel_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.StateLabel, "Enter the State to diplay the weather for.");
        }

        private void CountryLabel_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.CountryLabel, "Enter the Coutry if the City is not in the US. You can leave it blank for the US cities.");
        }

        /// <summary>
        /// Wired to LoadCheckbox. The box state is used only when Save writes LoadCRMAtStartup, so
        /// toggling it has no effect before then.
        /// </summary>
        private void metroCheckBox1_CheckedChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// A theme change is not applied live by this form; Save only stores the Theme text.
        /// </summary>
        private void Theme_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        private void RefreshInterval_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        private void CellBorderStyle_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
    }
}
