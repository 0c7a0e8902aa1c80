// The designer half of the dashboard form (its generated file was lost): the controls the code
// names, their layout, and the wiring of each event to the newest handler of its job.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using MetroFramework.Controls;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM
    {
        // FirstRun: the grids load on the first tab change; FirstOpen: the first item opened
        // restores the window once; UpdateChart: the charts load.
        private bool FirstRun = true, FirstOpen = true, UpdateChart = true, IsRefresh, SearchOpen;
        private string mysearch;

        public SalesOutlookCRM()
        {
            InitializeComponent();
            // the sizes and the refresh period (minutes) saved by the settings dialog
            var settings = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            try
            {
                ClientSize = new Size(Convert.ToInt32(settings.GetValue("FormWidth", "1211")), Convert.ToInt32(settings.GetValue("FormHeight", "712")));
                ShowGraph.Height = Convert.ToInt32(settings.GetValue("GraphHeight", "247"));
                timer1.Interval = Convert.ToInt32(settings.GetValue("RefreshInterval", "5")) * 60000;
            }
            catch (FormatException)
            {
            }
            // Under Mono a grid bound before it has a window regenerates its columns when its tab
            // is first shown, losing the loaders' headers and hidden columns: each gets its window now.
            foreach (var grid in new Control[] { OpportunityGrid, LeadGrid, ContactGrid, AccountGrid, ActivityGrid, CustomerServiceGrid, DocumentGrid })
            {
                var handle = grid.Handle;
            }
        }

        private IContainer components;
        private MetroFramework.Components.MetroStyleManager metroStyleManager1;
        private ToolTip toolTip1;
        private Timer timer1;
        private Timer timer2;
        private BackgroundWorker backgroundWorker1;
        private FlowLayoutPanel MainToolbar;
        private MetroLink NewItem, SearchTab, Settings;
        private new MetroLink Refresh;
        private MetroComboBox NewButton, SearchButton, RecentItems;
        private MetroTextBox txtSearch;
        private MetroLabel TodaysDate, Weather;
        private TableLayoutPanel tableLayoutPanel4;
        private MetroLink metroLink1, metroLink2, metroLink3, metroLink4, metroLink5, metroLink6, metroLink7, metroLink8,
            metroLink9, metroLink10, metroLink11, metroLink12, metroLink13, metroLink15, NewContact, EMAILNew;
        private Panel ShowGraph;
        private TableLayoutPanel tableLayoutPanel2;
        private Chart chart1, chart2, chart3;
        private ComboBox Chart1Graph, Chart2Graph, Chart3Graph, comboBox1;
        private ChartDataSet dataSet11, dataSet21, dataSet31;
        private ChartTableAdapter dataTable1TableAdapter, dataTable1TableAdapter2, dataTable1TableAdapter11;
        private TabPage DashBoard;
        private TableLayoutPanel tableLayoutPanel1;
        private MetroGrid AccountGrid, CustomerServiceGrid, DocumentGrid, ReportGrid;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            metroStyleManager1 = new MetroFramework.Components.MetroStyleManager(components) { Owner = this };
            StyleManager = metroStyleManager1;
            toolTip1 = new ToolTip(components);
            timer1 = new Timer(components) { Interval = 300000, Enabled = true };
            timer1.Tick += timer1_Tick;
            timer2 = new Timer(components) { Interval = 2000, Enabled = true };
            timer2.Tick += timer2_Tick;
            backgroundWorker1 = new BackgroundWorker();
            backgroundWorker1.DoWork += backgroundWorker1_DoWork_2;
            SuspendLayout();

            // tool bar: new, search, type-ahead filter, period, refresh, settings, date; the weather below it
            MainToolbar = new FlowLayoutPanel { Name = "MainToolbar", Dock = DockStyle.Top, Height = 36, WrapContents = false };
            MainToolbar.MouseHover += MainToolbar_MouseHover;
            NewItem = Link("NewItem", "New", NewItem_Click);
            NewButton = Combo("NewButton", 130, metroComboBox1_SelectedIndexChanged, "Opportunity", "Lead", "Contact", "Account", "Customer Service");
            NewButton.MouseEnter += NewButton_MouseEnter;
            SearchTab = Link("SearchTab", "Search", SearchTab_Click);
            SearchButton = Combo("SearchButton", 130, metroComboBox2_SelectedIndexChanged, "Opportunity", "Lead", "Contact", "Account", "Customer Service");
            txtSearch = new MetroTextBox { Name = "txtSearch", Width = 180, UseSelectable = true };
            txtSearch.TextChanged += txtSearch_TextChanged;
            RecentItems = Combo("RecentItems", 140, RecentItems_SelectedIndexChanged_1, "Recent - 30 days", "Recent - 90 days", "One Year", "All My Items", "All Items");
            Refresh = Link("Refresh", "Refresh", Refresh_Click_1);
            Refresh.MouseHover += Refresh_MouseHover;
            Settings = Link("Settings", "Settings", Settings_Click_1);
            Settings.MouseHover += Settings_MouseHover;
            TodaysDate = new MetroLabel { Name = "TodaysDate", AutoSize = true, Text = DateTime.Now.ToLongDateString(), Padding = new Padding(0, 6, 0, 0) };
            Weather = new MetroLabel { Name = "Weather", AutoSize = true, Dock = DockStyle.Top, Padding = new Padding(0, 6, 0, 0) };
            MainToolbar.Controls.AddRange(new Control[] { NewItem, NewButton, SearchTab, SearchButton, txtSearch, RecentItems, Refresh, Settings, TodaysDate });

            // links: new items from the selected row, then the Outlook folders
            tableLayoutPanel4 = new TableLayoutPanel { Name = "tableLayoutPanel4", Dock = DockStyle.Left, Width = 150, ColumnCount = 1, AutoScroll = true };
            metroLink9 = Link("metroLink9", "New Note", metroLink9_Click_1);
            metroLink4 = Link("metroLink4", "New Appointment", metroLink4_Click_2);
            metroLink10 = Link("metroLink10", "New Task", metroLink10_Click_1);
            metroLink11 = Link("metroLink11", "New Opportunity", metroLink11_Click_1);
            metroLink5 = Link("metroLink5", "New Inquiry", metroLink5_Click_2);
            NewContact = Link("NewContact", "New Contact", NewContact_Click);
            EMAILNew = Link("EMAILNew", "E-mail Contact", EMAILNew_Click);
            metroLink15 = Link("metroLink15", "Load Activities", metroLink15_Click_1);
            metroLink1 = Link("metroLink1", "Calendar", metroLink1_Click_2);
            metroLink2 = Link("metroLink2", "Tasks", metroLink2_Click_3);
            metroLink3 = Link("metroLink3", "Opportunities", metroLink3_Click_2);
            metroLink6 = Link("metroLink6", "Leads", metroLink6_Click_1);
            metroLink7 = Link("metroLink7", "Contacts", metroLink7_Click_1);
            metroLink8 = Link("metroLink8", "Accounts", metroLink8_Click_1);
            metroLink12 = Link("metroLink12", "Activities", metroLink12_Click_1);
            metroLink13 = Link("metroLink13", "Customer Service", metroLink13_Click);
            foreach (var l in new Control[] { metroLink9, metroLink4, metroLink10, metroLink11, metroLink5, NewContact, EMAILNew, metroLink15,
                metroLink1, metroLink2, metroLink3, metroLink6, metroLink7, metroLink8, metroLink12, metroLink13 })
            {
                l.Width = 140;
                tableLayoutPanel4.Controls.Add(l);
            }

            // the chart panel, shown with the Dashboard tab
            ShowGraph = new Panel { Name = "ShowGraph", Dock = DockStyle.Bottom, Height = 247 };
            tableLayoutPanel2 = new TableLayoutPanel { Name = "tableLayoutPanel2", Dock = DockStyle.Fill, ColumnCount = 3, RowCount = 2 };
            tableLayoutPanel2.MouseHover += tableLayoutPanel2_MouseHover;
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 28));
            tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
            dataSet11 = new ChartDataSet();
            dataSet21 = new ChartDataSet();
            dataSet31 = new ChartDataSet();
            dataTable1TableAdapter = new ChartTableAdapter();
            dataTable1TableAdapter2 = new ChartTableAdapter();
            dataTable1TableAdapter11 = new ChartTableAdapter();
            chart1 = NewChart("chart1", "Forcast Funnel-Next 30 days", SeriesChartType.Funnel, dataSet11, "Probability", "Expr1001", chart1_MouseHover);
            chart2 = NewChart("chart2", "Sales Performance", SeriesChartType.StackedColumn, dataSet21, "ShowMonth", "ShowTotal", chart2_MouseHover);
            chart3 = NewChart("chart3", "Percent to Close-Next 30 Days", SeriesChartType.Pie, dataSet31, "Probability", "Expr1001", chart3_MouseHover);
            string[] types = { "Point", "FastPoint", "Bubble", "Line", "Spline", "StepLine", "FastLine", "Bar", "StackedBar", "StackedBar100",
                "Column", "StackedColumn", "StackedColumn100", "Area", "SplineArea", "StackedArea", "StackedArea100", "Pie", "Doughnut", "Stock",
                "Candelstick", "Range", "RangeColumn", "Radar", "Polar", "ErrorBar", "BoxPlot", "Renko", "ThreeLineBreak", "Kagi",
                "PointAndFigure", "Funnel", "Pyramid" };
            Chart1Graph = new ComboBox { Name = "Chart1Graph", Width = 150 };
            Chart1Graph.Items.AddRange(types);
            Chart1Graph.SelectedIndexChanged += Chart1Graph_SelectedIndexChanged;
            Chart2Graph = new ComboBox { Name = "Chart2Graph", Width = 150 };
            Chart2Graph.Items.AddRange(types);
            Chart2Graph.SelectedIndexChanged += metroComboBox2_SelectedIndexChanged_1;
            Chart3Graph = new ComboBox { Name = "Chart3Graph", Width = 150 };
            Chart3Graph.Items.AddRange(types);
            Chart3Graph.SelectedIndexChanged += metroComboBox3_SelectedIndexChanged;
            for (int i = 0; i < 3; i++)
            {
                tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.3F));
                tableLayoutPanel2.Controls.Add(new[] { Chart1Graph, Chart2Graph, Chart3Graph }[i], i, 0);
                tableLayoutPanel2.Controls.Add(new[] { chart1, chart2, chart3 }[i], i, 1);
            }
            ShowGraph.Controls.Add(tableLayoutPanel2);

            // the record tabs: 0 Dashboard, 1 Opportunities, 2 Leads, 3 Contacts, 4 Accounts,
            // 5 Activities, 6 Customer Service, 7 Documents
            Tabs = new MetroTabControl { Name = "Tabs", Dock = DockStyle.Fill };
            Tabs.SelectedIndexChanged += Tabs_SelectedIndexChanged;
            Tabs.MouseHover += Tabs_MouseHover;
            CalendarGrid = Grid("CalendarGrid", null, null);
            CalendarGrid.Columns.Add("ApptTime", "Calendar");
            CalendarGrid.Columns.Add("ApptSubject", "Subject");
            CalendarGrid.Columns.Add("ApptEntryID", "EntryID");
            CalendarGrid.Columns[2].Visible = false;
            CalendarGrid.CellContentClick += CalendarGrid_CellContentClick_3;
            CalendarGrid.MouseHover += CalendarGrid_MouseHover;
            TaskGrid = Grid("TaskGrid", null, null);
            TaskGrid.Columns.Add("TaskDue", "Due");
            TaskGrid.Columns.Add("TaskSubject", "Tasks");
            TaskEntryID = new DataGridViewTextBoxColumn { Name = "TaskEntryID", HeaderText = "EntryID", Visible = false };
            TaskGrid.Columns.Add(TaskEntryID);
            TaskGrid.CellContentClick += TaskGrid_CellContentClick_3;
            TaskGrid.MouseHover += TaskGrid_MouseHover;
            ReportGrid = Grid("ReportGrid", null, null);
            ReportGrid.Columns.Add("ReportName", "Reports");
            ReportGrid.Columns.Add("ReportEntryID", "EntryID");
            ReportGrid.Columns[1].Visible = false;
            ReportGrid.CellDoubleClick += ReportGrid_CellContentDoubleClick;
            tableLayoutPanel1 = new TableLayoutPanel { Name = "tableLayoutPanel1", Dock = DockStyle.Fill, ColumnCount = 3 };
            for (int i = 0; i < 3; i++)
            {
                tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 33.3F));
                tableLayoutPanel1.Controls.Add(new[] { CalendarGrid, TaskGrid, ReportGrid }[i], i, 0);
            }
            DashBoard = new MetroTabPage { Name = "DashBoard", Text = "Dashboard" };
            DashBoard.Controls.Add(tableLayoutPanel1);
            OpportunityGrid = Grid("OpportunityGrid", OpportunityGrid_DoubleClick, null);
            LeadGrid = Grid("LeadGrid", LeadGrid_DoubleClick, LeadGrid_MouseHover);
            ContactGrid = Grid("ContactGrid", ContactGrid_DoubleClick, null);
            AccountGrid = Grid("AccountGrid", AccountGrid_DoubleClick, null);
            ActivityGrid = Grid("ActivityGrid", ActivityGrid_DoubleClick, null);
            CustomerServiceGrid = Grid("CustomerServiceGrid", CustomerServiceGrid_DoubleClick, null);
            DocumentGrid = Grid("DocumentGrid", null, null);
            Activities = new MetroTabPage { Name = "Activities", Text = "Activities" };
            Tabs.TabPages.Add(DashBoard);
            Tabs.TabPages.Add(Page("Opportunities", "Opportunities", OpportunityGrid));
            Tabs.TabPages.Add(Page("Leads", "Leads", LeadGrid));
            Tabs.TabPages.Add(Page("Contacts", "Contacts", ContactGrid));
            comboBox1 = new ComboBox { Name = "comboBox1", Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
            comboBox1.Items.Add("All Contacts");
            comboBox1.SelectedIndexChanged += comboBox1_SelectedIndexChanged_1;
            Tabs.TabPages[3].Controls.Add(comboBox1);
            Tabs.TabPages.Add(Page("Accounts", "Accounts", AccountGrid));
            Activities.Controls.Add(ActivityGrid);
            Tabs.TabPages.Add(Activities);
            Tabs.TabPages.Add(Page("CustomerService", "Customer Service", CustomerServiceGrid));
            Tabs.TabPages.Add(Page("Documents", "Documents", DocumentGrid));

            // the form
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(1211, 712);
            Controls.Add(Tabs);
            Controls.Add(ShowGraph);
            Controls.Add(tableLayoutPanel4);
            Controls.Add(Weather);
            Controls.Add(MainToolbar);
            Name = "SalesOutlookCRM";
            Text = "SalesOutlook CRM";
            Load += SalesOutlookCRM_Load;
            Activated += SalesOutlookCRM_Activated;
            FormClosing += SalesOutlookCRM_FormClosing;
            MouseHover += SalesOutlookCRM_MouseHover;
            MouseClick += SalesOutlookCRM_MouseClick;
            MouseMove += SalesOutlookCRM_MouseMove;
            MdiChildActivate += SalesOutlookCRM_MdiChildActivate;
            ResumeLayout(false);
        }

        private static MetroLink Link(string name, string text, EventHandler click)
        {
            var link = new MetroLink { Name = name, Text = text, AutoSize = true, UseSelectable = true };
            link.Click += click;
            return link;
        }

        private static MetroComboBox Combo(string name, int width, EventHandler changed, params object[] items)
        {
            var combo = new MetroComboBox { Name = name, Width = width, UseSelectable = true };
            combo.Items.AddRange(items);
            combo.SelectedIndexChanged += changed;
            return combo;
        }

        private static MetroGrid Grid(string name, EventHandler doubleClick, EventHandler hover)
        {
            var grid = new MetroGrid
            {
                Name = name, Dock = DockStyle.Fill, ReadOnly = true, AllowUserToAddRows = false, AllowUserToDeleteRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, RowHeadersVisible = false,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            };
            if (doubleClick != null) grid.DoubleClick += doubleClick;
            if (hover != null) grid.MouseHover += hover;
            return grid;
        }

        private static TabPage Page(string name, string text, Control grid)
        {
            var page = new MetroTabPage { Name = name, Text = text };
            page.Controls.Add(grid);
            return page;
        }

        private static Chart NewChart(string name, string title, SeriesChartType type, ChartDataSet data, string x, string y, EventHandler hover)
        {
            var chart = new Chart { Name = name, Dock = DockStyle.Fill, DataSource = data.DataTable1 };
            chart.ChartAreas.Add(new ChartArea("ChartArea1"));
            chart.Titles.Add(new Title(title));
            chart.Series.Add(new Series("Series1") { ChartType = type, XValueMember = x, YValueMembers = y, ChartArea = "ChartArea1" });
            chart.MouseHover += hover;
            return chart;
        }
    }
}
