/*
 * Loads CRM activity notes from an Outlook "Notes" subfolder into a themed grid, and opens
 * calendar, task, contact and opportunity items when a row is clicked in their grids.
 * GetActivities builds a DASL restriction from the current user name and a day window, queries the
 * restricted items through MyTable.GetRecords into an ADODB recordset, and copies that into a
 * DataTable bound to ActivityGrid. The click handlers each read a hidden entry-ID cell from the
 * single selected row, fetch the item through the shared olapp session, and show it through a
 * late-bound wrapper object created by ProgID. Shared state includes olapp, HostFolder, StoreID
 * and masterKey; ContactGrid's handler reads masterKey, which is opened in GetActivities, so that
 * method is expected to run first.
 */
using System;
using System.Data.OleDb;
using System.Reflection;
using System.Data;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;
using ADODB;
using MetroFramework.Forms;
using Microsoft.Win32;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        public Outlook.Application olapp;
        /// <summary>
        /// User name matched against the Account Manager property in every activity filter.
        /// </summary>
        private string WhoAmI;
        /// <summary>
        /// Holds the last DASL restriction built by GetActivities.
        /// </summary>
        private string MyDasl;
        private DateTime _expiryDate;
        /// <summary>
        /// FolderID and StoreID let CalendarGrid's click handler re-resolve HostFolder if the
        /// Outlook connection has to be recreated.
        /// </summary>
        private string FolderID;
        private string StoreID;
        public Outlook.Folder HostFolder;
        private MetroFramework.Controls.MetroGrid OpportunityGrid;
        private MetroFramework.Controls.MetroGrid ContactGrid;
        private DataGridViewTextBoxColumn Company;
        private DataGridViewTextBoxColumn Account;
        private TabPage Activities;
        private MetroFramework.Controls.MetroGrid ActivityGrid;
        private MetroFramework.Controls.MetroGrid CalendarGrid;
        private MetroFramework.Controls.MetroGrid TaskGrid;
        private DataGridViewTextBoxColumn TaskEntryID;
        /// <summary>
        /// Opened on HKCU\SOFTWARE\SalesOutlook in GetActivities and read later by ContactGrid's
        /// click handler.
        /// </summary>
        private RegistryKey masterKey;

        /// <summary>
        /// Days picks the filter: 0 loads every note unfiltered, 1 to 365 keeps notes modified
        /// since now minus Days whose Account Manager contains WhoAmI, and above 365 drops the date
        /// test and filters on Account Manager alone.
        /// </summary>
        private void GetActivities(Outlook.Folder HostFolder, short Days)
        {
            // Removing old columns lets the new DataSource generate a fresh column set in query
            // order.
            ActivityGrid.Columns.Clear();

            // Doubling single quotes keeps the name from ending the quoted Like literal; a null
            // WhoAmI becomes empty, so the pattern is '%%'.
            string safeWho = (WhoAmI ?? "").Replace("'", "''");

            // For example, Days = 30 sets the cutoff to exactly thirty days before the current
            // time, and it is also stored in the _expiryDate field.
            _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
            MyDasl =
                "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate +
                "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-" +
                "000000000046}/Account%20Manager\" Like '%" + safeWho + "%'";


            Outlook.Folder notesFolder = HostFolder.Folders["Notes"] as Outlook.Folder;

            MyDasl =
                "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate +
                "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-" +
                "000000000046}/Account%20Manager\" Like '%" + safeWho + "%'";
            Outlook.Items folderItems = null;
            // Past a year the date test is dropped, so the year-long window is the widest
            // date-based filter.
            if (Days > 365)
            {
                MyDasl =
                    "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-00000000" +
                    "0046}/Account%20Manager\" Like '%" + safeWho + "%'";
            }
            if (Days == 0)
            {
                folderItems = notesFolder.Items;
            }
            else
            {
                folderItems = notesFolder.Items.Restrict(MyDasl);
            }

            // This sorts the Items collection; the rows' order in the recordset comes from the
            // ORDER BY clause in the SQL below.
            folderItems.Sort("[Modified]", false);

            // Selects six named properties in a fixed order (activity date, type, subject, account
            // name, contact name, EntryID), which the column setup below relies on by index.
            String SQLLocal =
                "SELECT \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-0000" +
                "00000046}/Activity Date/0x00000040\" As ActivityDate,  " +
                "\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-0000000" +
                "00046}/Type\" As Type, Subject,  \"http://schemas.microsoft.com/mapi/string/{00020329" +
                "-0000-0000-C000-000000000046}/Account%20Name\" As company,  \"http://schemas.m" +
                "icrosoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Contact%20Name" +
                "\" As Contact, EntryID from Folder order by LastModificationTime desc";

            // Lets the form process pending messages before the query, which may take a while on a
            // large folder.
            Application.DoEvents();

            Recordset myRecordset = new Recordset();
            myRecordset = MyTable.GetRecords(folderItems, SQLLocal);
            // When the query returns no rows, the grid is left with its columns cleared and no new
            // data source.
            if (!myRecordset.EOF)
            {
                myRecordset.MoveFirst();
                DataTable dt = new DataTable("Activities");
                OleDbDataAdapter da = new OleDbDataAdapter();
                // RecordsetFill copies the ADODB recordset into the DataTable.
                RecordsetFill(dt, myRecordset);

                // CreateSubKey opens the key or creates it if missing; a missing Theme value
                // defaults to "Light", and any other value gives the dark colours.
                masterKey = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
                var theme = masterKey.GetValue("Theme", "Light").ToString();

                if (theme == "Light")
                {
                    this.ActivityGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                    this.ActivityGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue;
                    // RowTemplate styles are set before DataSource is assigned, so the rows
                    // created by binding pick them up.
                    this.ActivityGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                    this.ActivityGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                }
                else
                {
                    this.ActivityGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White;
                    this.ActivityGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Black;
                    this.ActivityGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.Black;
                    this.ActivityGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.White;
                }

                ActivityGrid.RowHeadersVisible = false;

                ActivityGrid.DataSource = dt;
                ActivityGrid.Columns[0].HeaderText = "Activity Date";
                ActivityGrid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[0].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                // Renaming columns lets other code look cells up by name; the subject and EntryID
                // columns keep the names generated from the DataTable.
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

                // EntryID is hidden but stays in the row so the item can be found again from a
                // selected row.
                ActivityGrid.Columns[5].HeaderText = "EntryID";
                ActivityGrid.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                ActivityGrid.Columns[5].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                ActivityGrid.Columns[5].Visible = false;
                // Any column past the six selected ones is hidden too; if only six exist, the
                // out-of-range index throws and the empty catch absorbs it.
                try
                {
                    ActivityGrid.Columns[6].Visible = false;
                }
                catch { }
            }
            ActivityGrid.BringToFront();
        }

        private void CalendarGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // Touching the folder checks whether the Outlook objects still respond; any failure
            // makes a new Application and looks HostFolder up again by its saved IDs.
            try
            {
                int i = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = new Outlook.Application();                 
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
   
            }

            // A RowIndex of -1 is the header row, so header clicks open nothing.
            if (e.RowIndex > -1)
            {
                try
                {
                    // Turning off TopMost lets the Outlook window appear above this form.
                    TopMost = false;
                    string opencal = "";
                    // An item opens only when exactly one row is selected.
                    if (CalendarGrid.SelectedRows.Count == 1)
                    {
                        opencal = CalendarGrid.SelectedRows[0].Cells["CalEntryID"].Value.ToString();

                        Outlook.AppointmentItem item;
                        // Missing.Value leaves out the store ID, so the lookup uses the session
                        // default.
                        item = (Outlook.AppointmentItem)olapp.Session.GetItemFromID(opencal, Missing.Value);
                        // The wrapper is created late-bound from its ProgID; its Item is set
                        // before Display is called.
                        dynamic ret = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeAppointmentItem");
                        ret.Item = item;
                        ret.Display();

                        // Clearing the locals drops this method's references to the COM objects.
                        ret = null;
                        item = null;
                    }
                }
                catch (NullReferenceException)
                {
                }
            }
        }

        /// <summary>
        /// Opens the selected task through the session's default store and a late-bound wrapper;
        /// unlike the calendar handler, it does not check the Outlook connection first.
        /// </summary>
        private void TaskGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex > -1)
            {
                TopMost = false;
                try
                {
                    string opentask = "";
                    if (TaskGrid.SelectedRows.Count == 1)
                    {
                        opentask = TaskGrid.SelectedRows[0].Cells["TaskEntryID"].Value.ToString();

                        Outlook.TaskItem item;
                        item = (Outlook.TaskItem)olapp.Session.GetItemFromID(opentask, Missing.Value);
                        dynamic ret = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeTaskItem");
                        ret.Item = item;
                        ret.Display();

                        ret = null;
                        item = null;
                    }
                }
                catch (NullReferenceException)
                {
                }
            }
        }

        private void ContactGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex > -1)
            {
                try
                {
                    TopMost = false;

                    // Reloads StoreID from the registry on every click; this also updates the
                    // field used later by the opportunity handler.
                    StoreID = System.Convert.ToString(masterKey.GetValue("SalesOutlookStoreID"));

                    string opencontact = "";
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        opencontact = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Outlook.ContactItem item;
                        // Unlike the calendar and task lookups, this passes the store ID from the
                        // registry.
                        item = (Outlook.ContactItem)olapp.Session.GetItemFromID(opencontact, StoreID);
                        dynamic ret = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
                        ret.Item = item;
                        ret.Display();

                        ret = null;
                        item = null;
                    }
                }
                catch (NullReferenceException)
                {
                }
            }
        }

        /// <summary>
        /// Opportunities are read as Outlook post items and looked up with whatever StoreID was
        /// last set.
        /// </summary>
        private void OpportunityGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex > -1)
            {
                TopMost = false;

                try
                {
                    string openopp = "";

                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {

                        openopp = OpportunityGrid.SelectedRows[0].Cells["OppEntryID"].Value.ToString();

                        // A selected item that is not a PostItem makes this cast throw
                        // InvalidCastException, which the catch below does not absorb.
                        var op = (Outlook.PostItem)olapp.Session.GetItemFromID(openopp, StoreID);
                        dynamic postitem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                        postitem.Item = op;
                        postitem.Display();

                        postitem = null;
                        op = null;
                    }
                }
                catch (NullReferenceException)
                {
                }
            }
        }
    }
}
