/*
 * Keeps the CRM main form in step with a running Outlook instance and with the user's view. Window
 * events, mouse events and both timers call CheckOutlook first, which closes the form when no
 * Outlook process exists. Hover and click handlers clear TopMost so Outlook windows can come in
 * front, and they attach balloon tooltips to the grids and charts. timer1 reloads the grids,
 * search results, opportunity graph and weather on every tick unless a search is open, while
 * timer2 runs its weather and graph load once and then switches itself off. Two click handlers
 * reach into Outlook: one fills ActivityGrid from the Notes subfolder through a recordset, and one
 * launches an external dashboard for the selected report.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using MetroFramework;
using MetroFramework.Forms;
using MetroFramework.Controls;
using MetroFramework.Components;
using System.Diagnostics;
using System.Data.OleDb;
using ADODB;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {
        private void AccountGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void ActivityGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void CustomerServiceGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void DocumentGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {

        }
        //*********************************************Activated Form and Check if Outlook is open
        private void SalesOutlookCRM_Activated(object sender, EventArgs e)
        {
            // Check if Outlook application is open

            CheckOutlook();
            //*********************************************Main Form of App
            this.TopLevel = true;

            // Restore window if minimised
            if (WindowState == FormWindowState.Minimized)
            {
                // Activation brings a minimised window back to normal size after confirming
                // Outlook is still running.
                WindowState = FormWindowState.Normal;
            }
        }

        //*********************************************Main Form of App
        private void SalesOutlookCRM_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Dropping the shared Outlook reference here only releases this form's handle to it;
            // no call closes Outlook itself.
            try
            { olapp = null; }
            catch {}
            
        }


        /// <summary>
        /// Hovering over the form re-checks Outlook and clears TopMost, so the form stops covering
        /// other windows once the pointer rests on it.
        /// </summary>
        private void SalesOutlookCRM_MouseHover(object sender, EventArgs e)
        {
            // Check if Outlook application is open
            CheckOutlook();
            try
            {
                this.TopMost = false;
            }
            catch { }
         }

        private void CalendarGrid_MouseHover(object sender, EventArgs e)
        {
            // ActiveForm is null when no form of this app is active, so setting TopMost throws and
            // is ignored. Clearing TopMost lets Outlook come in front again.
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
            // The same tooltip timing is reapplied on every hover: a 1000 ms wait before showing,
            // 5000 ms on screen and 500 ms between controls, with ShowAlways letting it appear
            // even when the form is not active. Only the text and target control differ between
            // the hover handlers.
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.CalendarGrid, "This view shows your Outlook calendar items for the next seven days. Click on an item to open it.");
        }
        private void TaskGrid_MouseHover(object sender, EventArgs e)
        {
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.TaskGrid, "This view shows your Outlook Tasks that are due or past due based on Today's Date.");
        }
        private void chart1_MouseHover(object sender, EventArgs e)
        {
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.chart1, "This chart defaults to showing the forecast $$ for the next 30 days. You can change the defult in settings.");
        }
        private void chart2_MouseHover(object sender, EventArgs e)
        {
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.chart2, "This chart defaults to showing the Sales Performance for the last two quarters. Including Lost , Won and Open Sales. You can change the defult in settings.");
        }
       
         private void Tabs_MouseHover(object sender, EventArgs e)
           {
               try
               {
                   MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
               }
               catch { }
               this.toolTip1.IsBalloon = true;
               this.toolTip1.AutoPopDelay = 5000;
               this.toolTip1.InitialDelay = 1000;
               this.toolTip1.ReshowDelay = 500;
               this.toolTip1.ShowAlways = true;
               this.toolTip1.SetToolTip(this.NewButton, "Select a Tab to see the items associated based on Selection");
           }
        /// <summary>
        /// Toolbar and panel hovers only release TopMost and set no tooltip.
        /// </summary>
        private void MainToolbar_MouseHover(object sender, EventArgs e)
        {
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
        }
        private void tableLayoutPanel2_MouseHover(object sender, EventArgs e)
        {
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
        }
        //*********************************************Main Form of App
        private void SalesOutlookCRM_MouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                // Any click on the form background drops TopMost, the same as the hover handlers.
                TopMost = false;
            }
            catch { }
        }
        /// <summary>
        /// Grid loading failures are swallowed here, so callers get no signal when LoadGrids
        /// throws.
        /// </summary>
        public void MyGrids()
        {
            try
            {

                LoadGrids();
            }
            catch { }
        }

        public void MyGraphs()
        {
            try
            {
                // The opportunity graph is only built while its panel is visible, so a hidden
                // panel skips the work entirely.
                if (tableLayoutPanel2.Visible == true)
                {
                    LoadOppGraph();
                }
            }
            catch { }
        }

        private void SalesOutlookCRM_MdiChildActivate(object sender, EventArgs e)
        {
            try
            {
                // If CheckOutlook closes the form, the TopMost change that follows still runs
                // inside the same try block.
                CheckOutlook();
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
        }
        private void chart3_MouseHover(object sender, EventArgs e)
        {
            try
            {
                MetroFramework.Forms.MetroForm.ActiveForm.TopMost = false;
            }
            catch { }
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.chart3, "This chart defults to showing the forecast % for the next 30 days. You can change the defult in settings.");
        }

        //*********************************************Main Form of App
        private void SalesOutlookCRM_MouseMove(object sender, MouseEventArgs e)
        {
             // Called on every mouse move over the form, so TopMost is cleared continuously while
             // the pointer is inside it.
             try
            {
                TopMost = false;
            }
            catch { }
        }

        private void metroLink15_Click(object sender, EventArgs e)
        {

        }

        private void metroLink15_Click_1(object sender, EventArgs e)
        {
            // A late-bound COM object is created by ProgID; because it is dynamic,
            // GetServerRecordset below is resolved only at run time.
            dynamic ppAddIn = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlook.Connect");

            // The Notes folder is looked up by name among the subfolders of the folder identified
            // by FolderID and StoreID in the shared Outlook session.
            Microsoft.Office.Interop.Outlook.Folder notesFolder =
            (Microsoft.Office.Interop.Outlook.Folder)olapp.Session.GetFolderFromID(FolderID, StoreID)
            .Folders["Notes"];

            // The query selects four named properties aliased ActivityDate, Type, company and
            // Contact, plus Subject and EntryID, newest modification first. This order fixes the
            // column indexes 0 to 5 used below.
            string Q = "SELECT \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Activity Date/0x00000040\" As ActivityDate,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Type\" As Type, Subject,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name\" As company,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Contact%20Name\" As Contact, EntryID from Folder order by LastModificationTime desc";
            // A message window stays open while the recordset is fetched and is closed after the
            // grid is bound.
            ShowMessage sm = new ShowMessage();
            sm.Show();

            ADODB.Recordset Items = new ADODB.Recordset();
            Items = ppAddIn.GetServerRecordset(notesFolder, Q);
            // An empty recordset leaves ActivityGrid bound to whatever data it already had.
            if (!Items.EOF)
            {
                Items.MoveFirst();
                DataTable activityTable = new DataTable("Activities");
                OleDbDataAdapter adapter1 = new OleDbDataAdapter();
                // RecordsetFill copies the ADODB rows into the DataTable, which is then used as
                // the grid's data source.
                RecordsetFill(activityTable, Items);

                ActivityGrid.DataSource = activityTable;
                ActivityGrid.Columns[0].HeaderText = "Activity Date";
                ActivityGrid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[0].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                // Renaming columns lets other code look them up by name; column 2 keeps the name
                // it got from the table.
                ActivityGrid.Columns[0].Name = "ActivityDate";
                ActivityGrid.BringToFront();
                ActivityGrid.Columns[1].HeaderText = "Type";
                ActivityGrid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[1].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                ActivityGrid.Columns[1].Name = "Type";

                ActivityGrid.Columns[2].HeaderText = "Note";
                ActivityGrid.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[2].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                ActivityGrid.Columns[3].HeaderText = "Company";
                ActivityGrid.Columns[3].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[3].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                ActivityGrid.Columns[3].Name = "Company";

                ActivityGrid.Columns[4].HeaderText = "Contact";
                ActivityGrid.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[4].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                ActivityGrid.Columns[4].Name = "Contact";
                ActivityGrid.Columns[5].HeaderText = "EntryID";
                ActivityGrid.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[5].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                // EntryID stays in the data but is hidden, so a selected row still carries the
                // Outlook item identifier.
                ActivityGrid.Columns[5].Visible = false;
                // A seventh column may not exist; indexing a missing column throws, and that is
                // ignored.
                try
                {
                    ActivityGrid.Columns[6].Visible = false;
                }
                catch { }
            }
            sm.Hide();
            sm.Close();
            ActivityGrid.BringToFront();
        }

        /// <summary>
        /// Double-clicking a report row launches the dashboard program with that report's name as
        /// its argument.
        /// </summary>
        private void ReportGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            TopMost = false;
            try
            {
                // Reading the count is only a probe: if the stored folder or its Outlook session
                // no longer responds, the catch reconnects by creating Outlook.Application and
                // fetching the folder again by FolderID and StoreID.
                int count = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Microsoft.Office.Interop.Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");

                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID)
                as Microsoft.Office.Interop.Outlook.Folder;
            }
            // A second probe repeats the reconnect once more; an exception thrown inside either
            // catch block leaves this handler.
            try
            {
                int count = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Microsoft.Office.Interop.Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");

                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID)
                as Microsoft.Office.Interop.Outlook.Folder;
            }
            // A row index of -1 means the header was double-clicked, so nothing is launched.
            if (e.RowIndex > -1)
            {
                try
                {
                    string r = "";
                    // Only a single selected row launches a report; zero or several selected rows
                    // do nothing.
                    if (ReportGrid.SelectedRows.Count == 1)
                    {
                        r = ReportGrid.SelectedRows[0].Cells["ReportName"].Value.ToString();
                        // The executable path is built from the 32-bit Program Files folder.
                        var programPath = Environment.GetEnvironmentVariable("ProgramFiles(x86)") + "\\SalesOutlook\\ExcelDashBoard.exe";
                        // Spaces become "~" so the whole name travels as one command-line
                        // argument, e.g. "Q1 Sales Summary" is passed as "Q1~Sales~Summary".
                        r = r.Replace(" ", "~");
                       
                        System.Diagnostics.Process.Start(programPath, r);
                    }
                }
                catch (NullReferenceException) { }
                catch (System.ComponentModel.Win32Exception) { }
            }
        }
        
        #region "Check Outlook Status"
        /// <summary>
        /// The check matches running processes named "Outlook" without the .exe suffix; with none
        /// found, the form hides, drops its Outlook reference and closes, which also raises
        /// FormClosing.
        /// </summary>
        private void CheckOutlook()
        {
            Process[] outlookProcesses = Process.GetProcessesByName("Outlook");
            if (outlookProcesses.Length > 0)
            {
                return;
            }
            else
            {
                Hide();
                //kill application
                olapp = null;
                Close();
            }
        }
        #endregion

        #region "Timers"

        /// <summary>
        /// Each step of the periodic refresh has its own try block, so a failure in one of them,
        /// e.g. the weather update, does not stop the others.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            CheckOutlook();
            // While a search is open the tick only checks Outlook and leaves the grids and search
            // results untouched.
            if (SearchOpen == false)
            {
                TodaysDate.Text = DateTime.Now.ToLongDateString();
                // IsRefresh is set before the reloads so the called loaders run with the flag
                // already on.
                this.IsRefresh = true;
                try
                {
                    try
                    {
                        LoadGrids();
                    }
                    catch { }
                    try
                    {
                        SearchGrid();
                    }
                    catch { }
                    try
                    {
                        if (tableLayoutPanel2.Visible == true)
                        {
                            RefreshOppGraph();
                        }
                    }
                    catch { }
                    try
                    {
                        updateweather();
                    }
                    catch { }
                }
                catch { }
            }
        }
        #endregion

        private void MyName_Click(object sender, EventArgs e)
        {

        }

        #region "Mouse Hover"

        /// <summary>
        /// The lead grid hover sets no TopMost change, unlike the other grid hovers.
        /// </summary>
        private void LeadGrid_MouseHover(object sender, EventArgs e)
        {
            this.toolTip1.IsBalloon = true;
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 1000;
            this.toolTip1.ReshowDelay = 500;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.SetToolTip(this.LeadGrid, "This view shows all Leads based on the selection. Double click to open a Lead.");
            // Flipping IsBalloon twice leaves it true, the same value set above.
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
            this.toolTip1.IsBalloon = !this.toolTip1.IsBalloon;
        }
        #endregion

        #region "Timer"
        /// <summary>
        /// Only the first tick does work, since the handler disables timer2 at the end.
        /// </summary>
        private void timer2_Tick(object sender, EventArgs e)
        {
            CheckOutlook();
            getweather();
            if (tableLayoutPanel2.Visible == true)
            {
                LoadOppGraph();
            }
            // Turning the timer off after one run makes getweather and the initial graph load
            // happen once, while later refreshes come from timer1.
            timer2.Enabled = false;
        }
        #endregion
    }
}
