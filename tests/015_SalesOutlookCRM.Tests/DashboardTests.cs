using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace SalesOutlookCRM.Tests
{
    // The Outlook host the user starts before the CRM (the dashboard closes itself without it).
    public sealed class OutlookHost : IDisposable
    {
        public static readonly string Dir = Path.Combine(Path.GetTempPath(), "t015-" + Guid.NewGuid().ToString("N"));
        public readonly Process Host;

        // the demo mailbox of Bob Smith, a meeting tomorrow and a task due yesterday
        public OutlookHost()
        {
            Directory.CreateDirectory(Path.Combine(Dir, "Outlook"));
            Environment.SetEnvironmentVariable("APPDATA", Dir);
            Environment.SetEnvironmentVariable("OUTLOOK_STORE", Path.Combine(Dir, "Outlook", "store.xml"));
            // the temporary files of the programs started, among them the workbooks that the
            // report program hands to Excel's viewer as it ends
            Environment.SetEnvironmentVariable("TMPDIR", Dir);
            File.Copy(Path.Combine(AppContext.BaseDirectory, "crm-demo.xml"), Path.Combine(Dir, "Outlook", "store.xml"), true);
            // the report program where the dashboard starts it, %ProgramFiles(x86)%\SalesOutlook; Mono
            // takes a program's folder from its path up to the last '/', so the folder named is
            // pf/bin/.. with the programs in pf/bin (and pf/SalesOutlook)
            Directory.CreateDirectory(Path.Combine(Dir, "SalesOutlook"));
            Directory.CreateDirectory(Path.Combine(Dir, "pf", "bin"));
            Process.Start("bash", "-c 'ln -s \"$0\"/* \"$1/bin\" && ln -s \"$1/bin\" \"$1/SalesOutlook\"' \"" + AppContext.BaseDirectory.TrimEnd('/') + "\" \"" + Path.Combine(Dir, "pf") + "\"").WaitForExit();
            Environment.SetEnvironmentVariable("ProgramFiles(x86)", Path.Combine(Dir, "pf", "bin") + "/..");
            var options = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            options.SetValue("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000");
            options.SetValue("SalesOutlookStoreID", "CRMSTORE0000000000000000000000000001");
            options.SetValue("UserName", "Bob Smith");
            options.Flush(); // on disk for the report program the dashboard starts
            var settings = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            settings.SetValue("Theme", "Light");
            settings.SetValue("DashBoardDefault", "400");
            var session = new Outlook.Application().Session;
            Outlook.AppointmentItem meeting = session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items.Add("IPM.Appointment.SalesOutlookAppt");
            meeting.Subject = "Acme review";
            meeting.Start = DateTime.Today.AddDays(1).AddHours(10);
            meeting.End = meeting.Start.AddHours(1);
            meeting.Save();
            Outlook.TaskItem task = session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks).Items.Add("IPM.Task.SalesOutlookTask");
            task.Subject = "Send quote";
            task.DueDate = DateTime.Today.AddDays(-1);
            task.Save();
            // Mono names a process after its executable file (/proc/PID/exe), so the host runs
            // under the runtime linked in as "Outlook"
            var runtime = Path.Combine(Dir, "Outlook", "Outlook");
            Process.Start("bash", "-c 'ln -f \"$(readlink -f \"$(which mono)\")\" \"$0\" || cp \"$(readlink -f \"$(which mono)\")\" \"$0\"' \"" + runtime + "\"").WaitForExit();
            // on a mailbox of its own: the running Outlook shows the items other programs display,
            // and the tests look for them in this process
            var host = new ProcessStartInfo(runtime, "\"" + Path.Combine(AppContext.BaseDirectory, "Outlook.exe") + "\"") { UseShellExecute = false };
            host.EnvironmentVariables["OUTLOOK_STORE"] = Path.Combine(Dir, "host", "store.xml");
            Host = Process.Start(host);
        }

        // the host, and the Excel viewers the report program left on screen
        public void Dispose()
        {
            Host.Kill();
            Host.WaitForExit();
            foreach (var p in Process.GetProcesses())
            {
                try
                {
                    if (File.ReadAllText("/proc/" + p.Id + "/cmdline").Contains(Dir)) p.Kill();
                }
                catch (IOException)
                {
                }
            }
        }
    }

    // The dashboard's jobs through the form JalviLinCRM.exe runs, on the demo mailbox.
    [Collection("dashboard")]
    public class DashboardTests : IClassFixture<OutlookHost>, IDisposable
    {
        private const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
        private readonly SalesOutlookCRM crm = new SalesOutlookCRM();

        public DashboardTests()
        {
            crm.Show();
        }

        // the dashboard and the item windows it opened
        public void Dispose()
        {
            crm.Dispose();
            var open = new Outlook.Application().Inspectors;
            while (open.Count > 0)
            {
                ((Outlook._Inspector)open[1]).Close(Outlook.OlInspectorClose.olDiscard);
            }
        }

        private object Call(string handler, params object[] args)
        {
            var m = typeof(SalesOutlookCRM).GetMethod(handler, Any);
            return m.Invoke(crm, m.GetParameters().Length == 2 && args.Length == 0 ? new object[] { crm, EventArgs.Empty } : args);
        }

        private T Field<T>(string name) => (T)typeof(SalesOutlookCRM).GetField(name, Any).GetValue(crm);

        private DataGridView Grid(string name) => Field<DataGridView>(name);

        private static string[] Column(DataGridView grid, string column) =>
            grid.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells[column].Value)).ToArray();

        private void Select(string grid, string entryId)
        {
            foreach (DataGridViewRow row in Grid(grid).Rows)
            {
                row.Selected = Convert.ToString(row.Cells["EntryID"].Value) == entryId;
            }
        }

        private dynamic Opened() => Field<Outlook.Application>("olapp").ActiveInspector().CurrentItem;

        // the weather of the settings' place from the weather service (its data file, where the
        // place is then saved), its whole text on screen; a place the service does not know shows none
        [Fact]
        public void WeatherOfTheSettingsPlace()
        {
            var file = Path.Combine(OutlookHost.Dir, "weather.xml");
            File.WriteAllText(file, "<weather><location code=\"US1\" city=\"Springfield\" state=\"IL\" country=\"US\" name=\"Springfield, IL\" temperature=\"41\" " +
                "wind=\"10 mph NW\" sky=\"Cloudy\"><day day=\"Monday\" date=\"12/14/2026\" low=\"35\" high=\"44\" sky=\"Rain\" /></location></weather>");
            Environment.SetEnvironmentVariable("REDEMPTION_WEATHER", file);
            var settings = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            settings.SetValue("City", "Springfield");
            settings.SetValue("State", "IL");
            settings.SetValue("Country", "US");
            Call("getweather");
            Assert.Equal("Weather for Springfield, IL\r\nTemperature: 41\r\nWind: 10 mph NW\r\nCloudy\r\n\r\nMonday (12/14/2026). Low: 35, High: 44, Rain", Field<Control>("Weather").Text);
            var weather = Field<Control>("Weather");
            Assert.True(weather.Parent.ClientRectangle.Contains(weather.Bounds) && weather.Width >= weather.PreferredSize.Width, weather.Bounds + " in " + weather.Parent.Name);
            Assert.Contains("saved=\"true\"", File.ReadAllText(file));
            settings.SetValue("City", "Atlantis");
            Call("getweather");
            settings.DeleteValue("City");
            Assert.Equal("", Field<Control>("Weather").Text);
        }

        // start: calendar (next 7 days) and overdue tasks, the period from the settings
        [Fact]
        public void StartListsCalendarTasksAndPeriod()
        {
            Assert.Contains("Acme review", Column(Grid("CalendarGrid"), "ApptSubject"));
            Assert.Equal(new[] { "Send quote" }, Column(Grid("TaskGrid"), "TaskSubject"));
            Assert.Equal("All My Items", Field<ComboBox>("RecentItems").Text);
        }

        // every record grid of the user's items, EntryID kept hidden
        [Fact]
        public void LoadGridsFillsEveryList()
        {
            Call("LoadGrids");
            Assert.Equal(new[] { "Acme Corp" }, Column(Grid("AccountGrid"), "Company"));
            Assert.Equal(new[] { "Jane Doe" }, Column(Grid("ContactGrid"), "FullName"));
            Assert.Equal(new[] { "Acme renewal" }, Column(Grid("OpportunityGrid"), "Subject"));
            Assert.Equal(new[] { "Sam Roe" }, Column(Grid("LeadGrid"), "FullName"));
            Assert.Equal(new[] { "Invoice question" }, Column(Grid("CustomerServiceGrid"), "Subject"));
            Assert.Equal(new[] { "Called Jane" }, Column(Grid("ActivityGrid"), "Subject"));
            Assert.Equal(new[] { "Acme contract.docx" }, Column(Grid("DocumentGrid"), "Name"));
            Assert.Equal(new[] { "Opp Report.xlsx" }, Column(Grid("ReportGrid"), "ReportName"));
            Assert.False(Grid("AccountGrid").Columns["EntryID"].Visible);
        }

        // a grid loaded while another tab shows keeps its headers and hidden id columns on its
        // first showing
        [Fact]
        public void FirstShowingKeepsTheGridSetUp()
        {
            Field<TabControl>("Tabs").SelectedIndex = 2;
            Call("LoadGrids");
            Field<TabControl>("Tabs").SelectedIndex = 1;
            Application.DoEvents();
            Assert.Equal("Opportunity Name", Grid("OpportunityGrid").Columns[0].HeaderText);
            Assert.False(Grid("OpportunityGrid").Columns["EntryID"].Visible);
        }

        // the period list: every manager's items, then the user's own again
        [Fact]
        public void PeriodChoosesWhoseItems()
        {
            Field<TabControl>("Tabs").SelectedIndex = 4;
            Field<ComboBox>("RecentItems").Text = "All Items";
            Assert.Equal(new[] { "Acme Corp", "Globex" }, Column(Grid("AccountGrid"), "Company").OrderBy(c => c));
            Field<ComboBox>("RecentItems").Text = "All My Items";
            Assert.Equal(new[] { "Acme Corp" }, Column(Grid("AccountGrid"), "Company"));
        }

        // the first tab change loads the grids; typing filters the list of the current tab
        [Fact]
        public void TypingFiltersTheCurrentTab()
        {
            Field<TabControl>("Tabs").SelectedIndex = 3;
            Field<TextBox>("txtSearch").Text = "jane";
            Assert.Equal(1, ((DataTable)Grid("ContactGrid").DataSource).DefaultView.Count);
            Field<TextBox>("txtSearch").Text = "nobody";
            Assert.Equal(0, ((DataTable)Grid("ContactGrid").DataSource).DefaultView.Count);
        }

        // a double click on a row opens its item
        [Theory]
        [InlineData(1, "OpportunityGrid", "OpportunityGrid_DoubleClick", "IOPP1")]
        [InlineData(2, "LeadGrid", "LeadGrid_DoubleClick", "ILEAD1")]
        [InlineData(3, "ContactGrid", "ContactGrid_DoubleClick", "ICON1")]
        [InlineData(4, "AccountGrid", "AccountGrid_DoubleClick", "IACC1")]
        [InlineData(5, "ActivityGrid", "ActivityGrid_DoubleClick", "INOTE1")]
        [InlineData(6, "CustomerServiceGrid", "CustomerServiceGrid_DoubleClick", "ICS1")]
        public void DoubleClickOpensTheRecord(int tab, string grid, string handler, string entryId)
        {
            Field<TabControl>("Tabs").SelectedIndex = tab;
            Select(grid, entryId);
            Call(handler);
            Assert.Equal(entryId, (string)Opened().EntryID);
        }

        // New: a blank item of the current tab's form
        [Fact]
        public void NewMakesAnItemOfTheTab()
        {
            Field<TabControl>("Tabs").SelectedIndex = 2;
            Call("NewItem_Click");
            Assert.Equal("IPM.Contact.Lead", (string)Opened().MessageClass);
        }

        // the New list: an opportunity for the selected account, filled from it
        [Fact]
        public void NewListFillsFromTheSelectedAccount()
        {
            Field<TabControl>("Tabs").SelectedIndex = 4;
            Select("AccountGrid", "IACC1");
            Field<ComboBox>("NewButton").Text = "Opportunity";
            var opp = Opened();
            Assert.Equal("IPM.Post.Opportunity", (string)opp.MessageClass);
            Assert.Equal("A1", (string)opp.UserProperties.Find("AccountID").Value);
        }

        // the links: a note, appointment, task, opportunity or inquiry for the selected opportunity
        [Theory]
        [InlineData("metroLink9_Click_1", "IPM.Post.Note")]
        [InlineData("metroLink4_Click_2", "IPM.Appointment.SalesOutlookAppt")]
        [InlineData("metroLink10_Click_1", "IPM.Task.SalesOutlookTask")]
        [InlineData("metroLink11_Click_1", "IPM.Post.Opportunity")]
        [InlineData("metroLink5_Click_2", "IPM.Post.CustomerService")]
        public void LinksFillFromTheSelectedOpportunity(string handler, string messageClass)
        {
            Field<TabControl>("Tabs").SelectedIndex = 1;
            Select("OpportunityGrid", "IOPP1");
            Call(handler);
            var item = Opened();
            Assert.Equal(messageClass, (string)item.MessageClass);
            Assert.Equal("Acme Corp", (string)item.UserProperties.Find("Account Name").Value);
            Assert.Equal("C1", (string)item.UserProperties.Find("ContactID").Value);
        }

        // an opportunity deleted for good (from Deleted Items too) since the list loaded: the new
        // appointment or task is given up with a message, and the dashboard stays open
        [Theory]
        [InlineData("metroLink4_Click_2")]
        [InlineData("metroLink10_Click_1")]
        public void LinkForADeletedRecordKeepsTheDashboard(string handler)
        {
            var session = Field<Outlook.Application>("olapp").Session;
            Outlook.PostItem gone = session.GetFolderFromID("FACCOPPORTUNITIES00000000000000000000000").Items.Add("IPM.Post.Opportunity");
            gone.Subject = "Initech pilot";
            gone.UserProperties.Find("Account Manager").Value = "Bob Smith";
            gone.Save();
            Call("LoadGrids");
            Field<TabControl>("Tabs").SelectedIndex = 1;
            Select("OpportunityGrid", gone.EntryID);
            gone.Delete();
            gone.Delete();
            string caption = null;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
                if (box == null) return;
                timer.Dispose();
                caption = box.Text;
                box.Close();
            };
            timer.Start();
            Call(handler);
            timer.Dispose();
            Assert.False(crm.IsDisposed);
            Assert.Equal("SalesOutlook", caption);
        }

        [Fact]
        public void NewContactOpensAContactForm()
        {
            Call("NewContact_Click");
            Assert.Equal("IPM.Contact.Account Contact", (string)Opened().MessageClass);
        }

        [Fact]
        public void EmailGoesToTheSelectedContact()
        {
            Field<TabControl>("Tabs").SelectedIndex = 3;
            Select("ContactGrid", "ICON1");
            Call("EMAILNew_Click");
            Assert.Equal("jane@acme.example", (string)Opened().To);
        }

        // the folder links open an Outlook window on their folder
        [Theory]
        [InlineData("metroLink1_Click_2", "Calendar")]
        [InlineData("metroLink3_Click_2", "Opportunities")]
        [InlineData("metroLink6_Click_1", "Leads")]
        [InlineData("metroLink8_Click_1", "Account Profiles")]
        [InlineData("metroLink13_Click", "Customer Service")]
        public void FolderLinksOpenTheFolder(string handler, string folder)
        {
            Call("LoadGrids");
            Call(handler);
            Assert.Equal(folder, Field<Outlook.Application>("olapp").ActiveExplorer().CurrentFolder.Name);
        }

        // the contact list again in full, whatever the period
        [Fact]
        public void ContactListReloadsInFull()
        {
            Call("LoadGrids");
            Field<ComboBox>("comboBox1").SelectedIndex = 0;
            Assert.Equal(new[] { "Jane Doe" }, Column(Grid("ContactGrid"), "FullName"));
        }

        // a report row starts the report program, which saves the workbook into APPDATA\SalesOutlook
        [Fact]
        public void ReportRowOpensTheReport()
        {
            Call("LoadGrids");
            Grid("ReportGrid").Rows[0].Selected = true;
            // the double-click as Mono raises it
            typeof(DataGridView).GetMethod("OnCellDoubleClick", Any).Invoke(Grid("ReportGrid"), new object[] { new DataGridViewCellEventArgs(0, 0) });
            var saved = Path.Combine(OutlookHost.Dir, "SalesOutlook", "Opp Report.xlsx");
            for (int i = 0; i < 300 && !File.Exists(saved); i++) System.Threading.Thread.Sleep(100);
            foreach (var p in Process.GetProcessesByName("mono").Concat(Process.GetProcessesByName("ExcelDashBoard")))
            {
                try
                {
                    if (File.ReadAllText("/proc/" + p.Id + "/cmdline").Contains(OutlookHost.Dir)) p.Kill();
                }
                catch (IOException)
                {
                }
            }
            Assert.True(File.Exists(saved));
        }

        // with the report program not installed the double-click does nothing
        [Fact]
        public void ReportRowWithoutTheReportProgram()
        {
            var programs = Environment.GetEnvironmentVariable("ProgramFiles(x86)");
            Environment.SetEnvironmentVariable("ProgramFiles(x86)", OutlookHost.Dir);
            try
            {
                Call("LoadGrids");
                Grid("ReportGrid").Rows[0].Selected = true;
                typeof(DataGridView).GetMethod("OnCellDoubleClick", Any).Invoke(Grid("ReportGrid"), new object[] { new DataGridViewCellEventArgs(0, 0) });
            }
            finally
            {
                Environment.SetEnvironmentVariable("ProgramFiles(x86)", programs);
            }
        }

        // the charts: the settings dialog's built-in SQL (Jet) over the reports database's
        // Opportunities table as 014's mapping makes it (dates as text), with the settings' title
        // and type: the user's sums by probability closing in 30 days, by quarter and status from
        // 90 days back
        [Fact]
        public void ChartsShowTheirSettingsQuery()
        {
            var reports = Path.Combine(OutlookHost.Dir, "JalviLin", "JalviLinReports.mdb");
            Directory.CreateDirectory(Path.GetDirectoryName(reports));
            File.WriteAllBytes(reports, new byte[0]);
            var db = new ADODB.Connection();
            db.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + reports);
            db.Execute("CREATE TABLE Opportunities (EntryID TEXT, Subject TEXT, [Account Manager] TEXT, [Opportunity Status] TEXT, Probability REAL, TotalPurchase REAL, [Expected Close Date] TEXT)", out _);
            var rows = new[] { ("Bob Smith", "Open", 50, 1000, 10), ("Bob Smith", "Open", 50, 500, 20), ("Bob Smith", "Won", 90, 2000, 5), ("Bob Smith", "Open", 90, 700, 45), ("Ann Lee", "Open", 50, 4000, 10), ("Bob Smith", "Lost", 10, 300, -100) };
            foreach (var (manager, status, probability, total, days) in rows)
            {
                db.Execute($"INSERT INTO Opportunities VALUES ('', '', '{manager}', '{status}', {probability}, {total}, '{DateTime.Today.AddDays(days):yyyy-MM-dd HH:mm:ss}')", out _);
            }
            db.Close();
            var settings = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            var names = new[] { "Chart1SQL", "Chart2SQL", "Chart3SQL", "Chart1Title", "Chart1Type" };
            var before = names.Select(n => settings.GetValue(n)).ToArray();
            foreach (var n in names.Take(3).Where(n => settings.GetValue(n) != null)) settings.DeleteValue(n);
            settings.SetValue("Chart1Title", "Funnel");
            settings.SetValue("Chart1Type", "Candelstick");
            try
            {
                var dialog = new UpdateSQL();
                typeof(UpdateSQL).GetMethod("button1_Click", Any).Invoke(dialog, new object[] { dialog, EventArgs.Empty });
                Call("LoadOppGraph");
            }
            finally
            {
                for (int i = 0; i < names.Length; i++)
                {
                    if (before[i] == null) settings.DeleteValue(names[i], false); else settings.SetValue(names[i], before[i]);
                }
            }
            string[] Points(string chart) => Field<System.Windows.Forms.DataVisualization.Charting.Chart>(chart).Series[0].Points.Select(p => p.XValue + ":" + p.YValues[0]).OrderBy(p => p).ToArray();
            var chart1 = Field<System.Windows.Forms.DataVisualization.Charting.Chart>("chart1");
            Assert.Equal("Funnel", chart1.Titles[0].Text);
            Assert.Equal(System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Candlestick, chart1.Series[0].ChartType);
            Assert.Equal(new[] { "50:1500", "90:2000" }, Points("chart1"));
            Assert.Equal(new[] { "50:1500", "90:2000" }, Points("chart3"));
            var quarters = rows.Where(r => r.Item1 == "Bob Smith" && r.Item5 > -90).GroupBy(r => { var d = DateTime.Today.AddDays(r.Item5); return "Q" + (d.Month + 2) / 3 + "," + d.Year + " " + r.Item2; });
            Assert.Equal(quarters.Select(g => g.Key + ":" + g.Sum(r => r.Item4)).OrderBy(p => p), Points("chart2"));
        }

        // a chart type chosen on the dashboard
        [Fact]
        public void ChartTypeListChangesTheChart()
        {
            Field<ComboBox>("Chart3Graph").Text = "PointAndFigure";
            Assert.Equal(System.Windows.Forms.DataVisualization.Charting.SeriesChartType.PointAndFigure, Field<System.Windows.Forms.DataVisualization.Charting.Chart>("chart3").Series[0].ChartType);
        }

        // the settings dialog saves what the dashboard and the add-in's launcher read
        [Fact]
        public void SettingsDialogSavesForTheirReaders()
        {
            var launcher = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\JalviLin");
            var before = launcher.GetValue("LoadCRMAtStartup");
            var dialog = new UpdateSQL();
            T Control<T>(string name) => (T)typeof(UpdateSQL).GetField(name, Any).GetValue(dialog);
            Control<ComboBox>("DefaultDashBoard").Text = "One Year";
            Control<TextBox>("City").Text = "Springfield";
            Control<CheckBox>("LoadCheckbox").Checked = false;
            typeof(UpdateSQL).GetMethod("button1_Click", Any).Invoke(dialog, new object[] { dialog, EventArgs.Empty });
            try
            {
                Assert.Equal("0", launcher.GetValue("LoadCRMAtStartup"));
                Assert.Equal("Springfield", Registry.CurrentUser.OpenSubKey(@"SOFTWARE\SalesOutlook").GetValue("City"));
                Call("LoadGrids");
                Assert.Equal("One Year", Field<ComboBox>("RecentItems").Text);
            }
            finally
            {
                Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook").SetValue("DashBoardDefault", "400");
                if (before != null) launcher.SetValue("LoadCRMAtStartup", before); else launcher.DeleteValue("LoadCRMAtStartup");
            }
        }

        // Refresh: the grids again, in the theme of the settings
        [Fact]
        public void RefreshReloadsInTheTheme()
        {
            var settings = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            settings.SetValue("Theme", "Dark");
            try
            {
                Call("Refresh_Click_1");
            }
            finally
            {
                settings.SetValue("Theme", "Light");
            }
            Assert.Equal(new[] { "Acme Corp" }, Column(Grid("AccountGrid"), "Company"));
            Assert.Equal(System.Drawing.Color.DarkSlateGray, Field<System.Windows.Forms.DataVisualization.Charting.Chart>("chart1").BorderSkin.PageColor);
        }

        // the refresh timer reloads the grids, except while a search is open
        [Fact]
        public void TimerRefreshWaitsForAnOpenSearch()
        {
            typeof(SalesOutlookCRM).GetField("SearchOpen", Any).SetValue(crm, true);
            Call("timer1_Tick");
            Assert.Equal(0, Grid("AccountGrid").Rows.Count);
            typeof(SalesOutlookCRM).GetField("SearchOpen", Any).SetValue(crm, false);
            Call("timer1_Tick");
            Assert.Equal(new[] { "Acme Corp" }, Column(Grid("AccountGrid"), "Company"));
        }

        // Search: the contact list picker over the tab's folder; the pick opens
        [Fact]
        public void SearchOpensThePick()
        {
            const string named = "{00020329-0000-0000-C000-000000000046},";
            File.WriteAllText(Path.Combine(OutlookHost.Dir, "SalesOutlook", "sosystemfolder.ini"),
                "[Contact List]\r\nColumnName1=Name\r\nFieldName1=" + named + "Contact Name\r\n" +
                "Folderpath=Account Profiles\\Account Contacts\r\n" +
                "RestrictionClause=[Contact Name] >= '<<mString>>' AND [Contact Name] < '<<UpperLimit>>'\r\n");
            Field<TabControl>("Tabs").SelectedIndex = 3;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var picker = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "SearchAny" && f.Visible);
                if (picker == null) return;
                timer.Dispose();
                picker.Controls.Find("SearchString", true)[0].Text = "Jane";
                ((Button)picker.Controls.Find("SearchButton", true)[0]).PerformClick();
                var list = (DataGridView)picker.Controls.Find("lstItem", true)[0];
                list.ClearSelection();
                list.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == "Jane Doe").Selected = true;
                ((Button)picker.Controls.Find("Button1", true)[0]).PerformClick();
            };
            timer.Start();
            Call("SearchTab_Click");
            Assert.Equal("ICON1", (string)Opened().EntryID);
        }

        [Fact]
        public void HoverExplainsTheList()
        {
            Call("LeadGrid_MouseHover");
            Assert.StartsWith("This view shows all Leads", Field<ToolTip>("toolTip1").GetToolTip(Grid("LeadGrid")));
        }
    }

    // The watchdog (CheckOutlook): the dashboard closes itself when no Outlook runs, and stays
    // while one does. Its own collection keeps the tests' Outlook host out of the way.
    [Collection("dashboard")]
    public class WatchdogTests
    {
        [Fact]
        public void DashboardClosesWithoutOutlook()
        {
            var start = new ProcessStartInfo("mono", "\"" + typeof(SalesOutlookCRM).Assembly.Location + "\" NoSplash") { UseShellExecute = false };
            start.EnvironmentVariables["APPDATA"] = OutlookHost.Dir;
            using (var crm = Process.Start(start))
            {
                bool outlook = Process.GetProcessesByName("Outlook").Length > 0;
                bool exited = crm.WaitForExit(20000);
                if (!exited)
                {
                    crm.Kill();
                }
                Assert.Equal(!outlook, exited);
            }
        }
    }
}
