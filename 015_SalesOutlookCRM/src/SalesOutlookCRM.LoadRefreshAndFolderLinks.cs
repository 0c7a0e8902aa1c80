/*
 * Handles the main CRM dashboard form's events: grid clicks, links that open Outlook folders,
 * choosing a time period, refresh, settings, load and chart type. They share the Outlook
 * application object that the load handler creates in olapp, so every Outlook call here needs load
 * to have run first. FolderID and StoreID come from the registry in the period handler. The folder
 * links read those fields, so the period handler must have run with FirstRun not true before those
 * links can reach the CRM folders. The theme is read from the registry SalesOutlook key at load
 * and again on refresh, and both apply the same mapping.
 */
using Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using MetroFramework;
using MetroFramework.Forms;
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using SalesOutlookCRM;
using System.Linq;
using System.Data;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {

        /// <summary>
        /// Opens the Outlook task whose entry id sits in the TaskEntryID cell of the one selected
        /// row. The entry id is resolved through the Outlook session, wrapped in the object
        /// registered as SalesOutlookOMG.SafeTaskItem, and shown through that wrapper's Display.
        /// </summary>
        private void TaskGrid_CellContentClick_2(object sender, DataGridViewCellEventArgs e)
        {

            // A row index of -1 is the header row, so clicks on column headers do nothing.
            if (e.RowIndex > -1)
            {
                try
                {
                    // Drops TopMost so the task window that opens can appear above this form
                    // instead of behind it.
                    this.TopMost = false;
                    string EntryID = "";
                    // Acts only when exactly one row is selected; with zero or several rows the
                    // click is ignored.
                    if (TaskGrid.SelectedRows.Count == 1)
                    {
                        // Throws NullReferenceException if the cell is empty, which the catch
                        // below turns into closing the form.
                        EntryID = TaskGrid.SelectedRows[0].Cells["TaskEntryID"].Value.ToString();

                        // GetItemFromID looks the id up in the current session; the result is
                        // assigned straight to TaskItem, so the id must belong to a task.
                        Microsoft.Office.Interop.Outlook.TaskItem taskitem = olapp.Session.GetItemFromID(EntryID);
                        // Created late-bound by ProgID, so its members are only checked at run
                        // time; the Item assignment and Display call below depend on that
                        // registered class.
                        dynamic safetaskitem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeTaskItem");
                        safetaskitem.Item = taskitem;
                        safetaskitem.Display();

                        // Drops the local references once the window is shown.
                        safetaskitem = null;
                        taskitem = null;

                    }
                }
                catch (NullReferenceException ex)
                {
                    // Only a NullReferenceException is caught here, and it closes the whole form;
                    // other exceptions leave this handler.
                    this.Close();
                }

            }
        }

        /// <summary>
        /// Opens the default Outlook calendar in a new Explorer window, separate from any Outlook
        /// window already open.
        /// </summary>
        private void metroLink1_Click(object sender, EventArgs e)
        {



            Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
            Microsoft.Office.Interop.Outlook.Explorer shell;
            // The `as` cast yields null rather than throwing if the default folder is not a
            // Folder.
            Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar) as Microsoft.Office.Interop.Outlook.Folder;

            // Adds a new explorer over that folder in normal display mode; Display below makes it
            // visible.
            shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

            shell.Display();


        }

        /// <summary>
        /// Same steps as the calendar link, but for the default Outlook Tasks folder.
        /// </summary>
        private void metroLink2_Click_2(object sender, EventArgs e)
        {
            Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
            Microsoft.Office.Interop.Outlook.Explorer shell;
            Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderTasks) as Microsoft.Office.Interop.Outlook.Folder;

            shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

            shell.Display();
        }

        /// <summary>
        /// Reloads every CRM section for the period named in RecentItems. It first reads the CRM
        /// folder and store ids from the registry, then resolves HostFolder from them. Each of the
        /// seven loaders then gets HostFolder and a number taken from the chosen text.
        /// </summary>
        private void RecentItems_SelectedIndexChanged_1(object sender, EventArgs e)
        {
            // Skipped while FirstRun is true, so nothing loads and FolderID, StoreID and
            // HostFolder are not updated here.
            if (FirstRun != true)
            {

                // CreateSubKey opens the key, creating it if absent; a newly created key has no
                // values, so the reads below would find nothing.
                Microsoft.Win32.RegistryKey optionsKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
                {
                    // Both registry values must exist, since ToString is called on GetValue's
                    // result directly.
                    FolderID = optionsKey.GetValue("AccountProfileFolderID").ToString();
                    StoreID = optionsKey.GetValue("SalesOutlookStoreID").ToString();
                    // These fields are reused later by the folder links, which call
                    // GetFolderFromID with the same FolderID and StoreID.
                    HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                }

                // A message window stays up while the loaders run. Show followed by Refresh paints
                // it at once, because the loaders block the UI thread.
                ShowMessage show = new ShowMessage();
                show.Show();
                show.Refresh();

                // The text chooses the number given to every loader. For example, "One Year"
                // passes 365 to each Get call. The numbers match the DashBoardDefault registry
                // strings mapped in the load handler. Text that matches no case runs no loader,
                // and the message window still opens and closes.
                switch (RecentItems.Text)
                {
                    case "Recent - 30 days":

                        GetOpportunities(HostFolder, 30);
                        GetLeads(HostFolder, 30);
                        GetContacts(HostFolder, 30);
                        GetAccounts(HostFolder, 30);
                        GetActivities(HostFolder, 30);
                        GetCustomerService(HostFolder, 30);
                        GetDocuments(HostFolder, 30);
                        break;
                    case "Recent - 90 days":
                        GetOpportunities(HostFolder, 90);
                        GetLeads(HostFolder, 90);
                        GetContacts(HostFolder, 90);
                        GetAccounts(HostFolder, 90);
                        GetActivities(HostFolder, 90);
                        GetCustomerService(HostFolder, 90);
                        GetDocuments(HostFolder, 90);
                        break;
                    case "One Year":
                        GetOpportunities(HostFolder, 365);
                        GetLeads(HostFolder, 365);
                        GetContacts(HostFolder, 365);
                        GetAccounts(HostFolder, 365);
                        GetActivities(HostFolder, 365);
                        GetCustomerService(HostFolder, 365);
                        GetDocuments(HostFolder, 365);
                        break;
                    // This case passes 400, not a day count taken from its label.
                    case "All My Items":
                        GetOpportunities(HostFolder, 400);
                        GetLeads(HostFolder, 400);
                        GetContacts(HostFolder, 400);
                        GetAccounts(HostFolder, 400);
                        GetActivities(HostFolder, 400);
                        GetCustomerService(HostFolder, 400);
                        GetDocuments(HostFolder, 400);
                        break;
                    // This case passes 0 to every loader.
                    case "All Items":
                        GetOpportunities(HostFolder, 0);
                        GetLeads(HostFolder, 0);
                        GetContacts(HostFolder, 0);
                        GetAccounts(HostFolder, 0);
                        GetActivities(HostFolder, 0);
                        GetCustomerService(HostFolder, 0);
                        GetDocuments(HostFolder, 0);
                        break;
                }
                // Reached only if no loader throws; an exception would leave the message window
                // open.
                show.Hide();
                show.Close();
            }
        }


        /// <summary>
        /// Has an empty body; calling it does nothing.
        /// </summary>
        public void LoadAll()
        {

        }

        /// <summary>
        /// Application.Run runs a message loop for the Splash form on the calling thread, and it
        /// does not return until that form closes.
        /// </summary>
        public void StartForm()
        {

            System.Windows.Forms.Application.Run(new Splash());

        }

        /// <summary>
        /// Brings the dashboard up to date: it checks Outlook, updates the date label, marks the
        /// refresh, reapplies the theme, then reloads weather, grids, search results and the graph.
        /// </summary>
        private void Refresh_Click_1(object sender, EventArgs e)
        {

            CheckOutlook();
            TodaysDate.Text = DateTime.Now.ToLongDateString();
            // IsRefresh stays true after this handler; nothing in this file resets it.
            IsRefresh = true;
               masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
               // A missing Theme value falls back to "Light", so a first run gets the light theme.
               string Theme = masterKey.GetValue("Theme", "Light").ToString();


               // Only the exact string "Light" gives the light look; any other value, such as
               // "Dark" or a misspelt "light", falls to the dark branch. Unlike load, this does
               // not set the form's Style.
               switch (Theme)
               {
                   case "Light":
                       metroStyleManager1.Theme = MetroFramework.MetroThemeStyle.Light;
                       chart1.BorderSkin.PageColor = Color.White;
                       chart2.BorderSkin.PageColor = Color.White;
                       chart3.BorderSkin.PageColor = Color.White;
                       break;

                   default:
                       metroStyleManager1.Theme = MetroFramework.MetroThemeStyle.Dark;
                       chart1.BorderSkin.PageColor = Color.DarkSlateGray;
                       chart2.BorderSkin.PageColor = Color.DarkSlateGray;
                       chart3.BorderSkin.PageColor = Color.DarkSlateGray;
                       break;
               }

               // Each reload step has its own empty catch, so one failing step does not stop the
               // others or keep the message window from closing. The outer catch guards the
               // message window calls themselves.
               try
               {
                   ShowMessage show = new ShowMessage();
                   show.Show();
                   show.Refresh();

                   try { updateweather(); } catch { }
                   try { LoadGrids(); }
                   catch { }

                   try { SearchGrid();}
                   catch { }
               
                   // The graph is rebuilt only when its panel is visible; when hidden, the graph
                   // keeps its old data.
                   try { if (tableLayoutPanel2.Visible) { LoadOppGraph(); } }
                   catch { }

                   show.Hide();
                   show.Close();
               }
               catch { }

        }

        /// <summary>
        /// Opens the UpdateSQL dialog modally, so this form waits until it closes.
        /// </summary>
        private void Settings_Click_1(object sender, EventArgs e)
        {

            // Cleared so the dialog is not hidden behind this form.
            this.TopMost = false;

            UpdateSQL settingsDialog = new UpdateSQL();
            // Sharing the style manager gives the dialog the same theme as the dashboard.
            settingsDialog.StyleManager = this.StyleManager;
            settingsDialog.ShowDialog();

        }





        private void OpportunityGrid_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void LeadGrid_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void ContactGrid_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void AccountGrid_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void ActivityGrid_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void CustomerServiceGrid_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void dataTable1BindingSource3_CurrentChanged(object sender, EventArgs e)
        {

        }

        private void dataTable1BindingSource_CurrentChanged(object sender, EventArgs e)
        {

        }


        private void txtSearch_Click_2(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Opens the Opportunities subfolder of the CRM host folder in a new Outlook explorer.
        /// </summary>
        private void metroLink3_Click_2(object sender, EventArgs e)
        {
            try
            {

                Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
                Microsoft.Office.Interop.Outlook.Explorer shell;
                // Needs FolderID and StoreID from the period handler. If they are unset, or any
                // step fails, the catch closes this form.
                Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                // The Folders indexer looks the child up by its display name, so renaming that
                // Outlook folder breaks this link.
                d = d.Folders["Opportunities"] as Microsoft.Office.Interop.Outlook.Folder;

                shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

                shell.Display();
            }
            catch
            {
                this.Close();
            }
        }

        /// <summary>
        /// Opens the Leads folder, which sits beside the host folder rather than under it.
        /// </summary>
        private void metroLink6_Click_1(object sender, EventArgs e)
        {
            try
            {

                Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
                Microsoft.Office.Interop.Outlook.Explorer shell;
                Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                // Parent moves up one level from the host folder before the name lookup; Parent is
                // typed as object, so the member call on it is late-bound.
                d = d.Parent.Folders["Leads"] as Microsoft.Office.Interop.Outlook.Folder;

                shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

                shell.Display();
            }
            catch
            {
                this.Close();
            }
        }

        /// <summary>
        /// Opens the Account Contacts subfolder of the host folder; any failure closes the form.
        /// </summary>
        private void metroLink7_Click_1(object sender, EventArgs e)
        {
            try
            {

                Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
                Microsoft.Office.Interop.Outlook.Explorer shell;
                Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                d = d.Folders["Account Contacts"] as Microsoft.Office.Interop.Outlook.Folder;

                shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

                shell.Display();
            }
            catch
            {
                this.Close();
            }
        }

        /// <summary>
        /// Opens the host folder itself, with no subfolder step.
        /// </summary>
        private void metroLink8_Click_1(object sender, EventArgs e)
        {
            try
            {

                Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
                Microsoft.Office.Interop.Outlook.Explorer shell;
                Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;

                shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

                shell.Display();
            }
            catch
            {
                this.Close();
            }
        }

        /// <summary>
        /// Opens the Notes subfolder of the host folder; any failure closes the form.
        /// </summary>
        private void metroLink12_Click_1(object sender, EventArgs e)
        {
            try
            {

                Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
                Microsoft.Office.Interop.Outlook.Explorer shell;

                Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                d = d.Folders["Notes"] as Microsoft.Office.Interop.Outlook.Folder;
                shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

                shell.Display();
            }
            catch
            {
                this.Close();
            }
        }

        /// <summary>
        /// Opens the Customer Service subfolder of the host folder; any failure closes the form.
        /// </summary>
        private void metroLink13_Click(object sender, EventArgs e)
        {
            try
            {

                Microsoft.Office.Interop.Outlook.Explorers xp = olapp.Explorers;
                Microsoft.Office.Interop.Outlook.Explorer shell;
                Microsoft.Office.Interop.Outlook.Folder d = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                d = d.Folders["Customer Service"] as Microsoft.Office.Interop.Outlook.Folder;
                shell = xp.Add(d, Microsoft.Office.Interop.Outlook.OlFolderDisplayMode.olFolderDisplayNormal);

                shell.Display();
            }
            catch
            {
                this.Close();
            }
        }

        private void metroDateTime1_ValueChanged(object sender, EventArgs e)
        {

        }

        private void TodaysDate_Click(object sender, EventArgs e)
        {

        }

        private void DocumentGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void chart1_Click(object sender, EventArgs e)
        {

        }

        private void bindingSource1_CurrentChanged(object sender, EventArgs e)
        {

        }

        private void tableLayoutPanel4_Paint(object sender, PaintEventArgs e)
        {

        }



        /// <summary>
        /// Starts Outlook automation, applies the saved theme, loads calendar and tasks, then turns
        /// the saved dashboard default into RecentItems text. That text later picks the load
        /// period.
        /// </summary>
        private void SalesOutlookCRM_Load(object sender, EventArgs e)
        {
            // Every Outlook call in this file goes through olapp, so this must run before any
            // handler that uses it.
            olapp = new Microsoft.Office.Interop.Outlook.Application();

            masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
            string Theme = masterKey.GetValue("Theme", "Light").ToString();


            switch (Theme)
            {
                case "Light":
                    metroStyleManager1.Theme = MetroFramework.MetroThemeStyle.Light;
                    chart1.BorderSkin.PageColor = Color.White;
                    chart2.BorderSkin.PageColor = Color.White;
                    chart3.BorderSkin.PageColor = Color.White;
                    // Only the light branch sets the form's accent colour here; the dark branch
                    // leaves Style as it was.
                    this.Style = MetroFramework.MetroColorStyle.Blue;
                    break;

                default:
                    metroStyleManager1.Theme = MetroFramework.MetroThemeStyle.Dark;
                    chart1.BorderSkin.PageColor = Color.DarkSlateGray;
                    chart2.BorderSkin.PageColor = Color.DarkSlateGray;
                    chart3.BorderSkin.PageColor = Color.DarkSlateGray;
                    break;
            }


            // These use HostFolder as it is at this point. The period handler is what assigns it
            // from the registry in this file.
            GetCalendar(HostFolder);
            GetTasks(HostFolder);


            Microsoft.Win32.RegistryKey keys = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
            // A missing DashBoardDefault value defaults to "30". For example, a stored "365"
            // becomes the text "One Year", and the period handler later turns that into 365. An
            // unknown value leaves RecentItems unchanged.
            string DashboardDefault = System.Convert.ToString(keys.GetValue("DashBoardDefault", "30"));

            try
            {
                switch (DashboardDefault)
                {
                    case "30":
                        RecentItems.Text = "Recent - 30 days";
                        break;
                    case "90":
                        RecentItems.Text = "Recent - 90 days";
                        break;
                    case "365":
                        RecentItems.Text = "One Year";
                        break;
                    case "400":
                        RecentItems.Text = "All My Items";
                        break;
                    case "0":
                        RecentItems.Text = "All Items";
                        break;
                }
            }
            catch { }

            // Keeps the form a top-level window, but not pinned above other windows, so Outlook
            // windows opened later can cover it.
            this.TopLevel = true;
            this.TopMost = false;

        }

        /// <summary>
        /// True only when the DataSet is non-null and at least one of its tables has a row. A
        /// DataSet with no tables, or only empty ones, gives false; one table with 3 rows gives
        /// true.
        /// </summary>
        bool HasRecords(DataSet dataSet)
        {
            return dataSet != null && dataSet.Tables.Cast<DataTable>().Any(dt => dt.Rows.Count > 0);
        }

        private void bindingSource1_CurrentChanged_1(object sender, EventArgs e)
        {

        }

        private void bindingSource1_CurrentChanged_2(object sender, EventArgs e)
        {

        }

        private void bindingSource1_CurrentChanged_3(object sender, EventArgs e)
        {

        }

        private void Chart1Type_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Sets the first series of chart1 to the type named by Chart1Graph's text. It reads that
        /// control, not the sender, so it works whichever control raised the event. Text matching
        /// no case leaves the type unchanged. chart1 must have at least one series, or Series[0]
        /// throws.
        /// </summary>
        private void Chart1Type_SelectedIndexChanged_1(object sender, EventArgs e)
        {
            // Each case string maps to the SeriesChartType member of the same name, so new options
            // must use those exact strings in the selector.
            switch (Chart1Graph.Text)
            {
                case "Point":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
                    break;
                case "FastPoint":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint;
                    break;
                case "Bubble":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bubble;
                    break;
                case "Line":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
                    break;
                case "Spline":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Spline;
                    break;
                case "StepLine":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StepLine;
                    break;
                case "FastLine":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine;
                    break;
                case "Bar":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bar;
                    break;
                case "StackedBar":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar;
                    break;
                case "StackedBar100":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100;
                    break;
                case "Column":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column;
                    break;
                case "StackedColumn":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;
                    break;
                case "StackedColumn100":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100;
                    break;
                case "Area":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area;
                    break;
                case "SplineArea":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.SplineArea;
                    break;
                case "StackedArea":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea;
                    break;
                case "StackedArea100":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea100;
                    break;
                case "Pie":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Stock;
                    break;
                // The label differs in spelling from the enum member it selects, so the selector's
                // item must use this label exactly.
                case "Candelstick":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Candlestick;
                    break;
                case "Range":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;
                    break;
                case "Radar":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Radar;
                    break;
                case "Polar":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Polar;
                    break;
                case "ErrorBar":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ErrorBar;
                    break;
                case "BoxPlot":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.BoxPlot;
                    break;
                case "Renko":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Renko;
                    break;
                case "ThreeLineBreak":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ThreeLineBreak;
                    break;
                case "Kagi":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Kagi;
                    break;
                case "PointAndFigure":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.PointAndFigure;
                    break;
                case "Funnel":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }
        }
    }
}
