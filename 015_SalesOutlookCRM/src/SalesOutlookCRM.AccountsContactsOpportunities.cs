/*
 * Loads CRM records from Outlook folders into three WinForms grids: accounts from the given folder
 * itself, contacts from its "Account Contacts" subfolder and opportunities from its
 * "Opportunities" subfolder. Each method builds a DASL filter from the Days window and the WhoAmI
 * value, restricts the folder's items with it and sorts them. It then hands the items and a SELECT
 * statement to MyTable.GetRecords, which returns an ADODB recordset. RecordsetFill copies that
 * recordset into a new DataTable, which becomes the grid's data source, and the columns are then
 * labelled, sized and hidden by position. The fields _expiryDate, MyDasl and masterKey are shared
 * and overwritten by every call, so they only hold the values from the latest load.
 */
using System;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {
        /// <summary>
        /// Fills AccountGrid with items of HostFolder whose Account Manager contains WhoAmI and
        /// that changed within the last Days days. A Days of 0 loads every item in the folder with
        /// no filter at all, and a Days above 365 keeps the manager test but drops the date test.
        /// Unlike the other two loaders, failures while reading the folder's items are caught here.
        /// </summary>
        private void GetAccounts(Outlook.Folder HostFolder, Int16 Days)
        {
            //Declare variables to hold temporary values in.
            Outlook.Items folderItems = null;

            // Removing the old columns first means a load that finds nothing leaves an empty grid
            // instead of the previous result.
            AccountGrid.Columns.Clear();
            // Days = 30 gives a cutoff 30 days before now; with Days = 0 the cutoff is now, but
            // the filter is then not used.
            _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
            // The cutoff becomes text in the current culture's default DateTime format. Single
            // quotes in WhoAmI are doubled so that a name such as O'Neil stays inside the quoted
            // literal as O''Neil. The % on both sides makes Like match the name anywhere in the
            // property, and a null WhoAmI is treated as an empty string.
            MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + (WhoAmI ?? "").Replace("'", "''") + "%'";
            // For Days = 400 this replaces the filter with the manager test alone, so items of any
            // age are returned; Days = 365 still keeps the date test.
            if (Days > 365) { MyDasl = "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + (WhoAmI ?? "").Replace("'", "''") + "%'"; }
            // Zero skips Restrict entirely, so even the manager test is not applied.
            if (Days == 0)
            {
                // With Days = 0 the whole collection is used, and a failure reading it is ignored
                // just as in the Restrict branch below.
                try { folderItems = HostFolder.Items; } catch { }
            }
            else
            {
                // Any failure in Items or Restrict is swallowed, leaving folderItems null. The grid then
                // stays cleared and no error is shown.
                try { folderItems = HostFolder.Items.Restrict(MyDasl); } catch { }
            }

            // The null check covers both swallowed exceptions; with zero matching items the grid
            // is simply left cleared.
            if (folderItems != null && folderItems.Count != 0)
            {
                // Sorts the collection by Subject in descending order before it is passed to
                // GetRecords.
                folderItems.Sort("[Subject]", true);
                // The SELECT fixes the column order that the index-based setup below depends on:
                // Company, Phone, City, State, Type, Status, EntryID, Subject. Adding or moving a
                // field here shifts every Columns[n] below.
                string SQLStatement = "SELECT \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name\" As Company, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountPhone\" As Phone, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountCity\" As City, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountState\" As State, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountType\" As Type, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Status\" As Status , EntryID, Subject from Folder order by Subject";

                ADODB.Recordset MyRecordsR = new ADODB.Recordset();

                // CreateSubKey opens the per-user settings key, creating it if absent, so GetValue
                // can fall back to "Light" when no Theme has been stored.
                masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
                var Theme = masterKey.GetValue("Theme", "Light").ToString();
                // Only the exact string "Light" selects the light scheme; any other stored value
                // gets the dark one.
                if (Theme == "Light")
                {
                    AccountGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                    AccountGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue;
                    // RowTemplate only affects rows created after it is set, which is why the
                    // styling comes before the DataSource is bound.
                    AccountGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                    AccountGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                }
                else
                {
                    AccountGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White;
                    AccountGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Black;
                    AccountGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.Black;
                    AccountGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.White;
                }

                // Hides the row selector column so the grid shows only data columns.
                AccountGrid.RowHeadersVisible = false;

                // GetRecords runs SQLStatement against the sorted items; the returned recordset
                // replaces the empty one created above.
                MyRecordsR = SalesOutlookCRM.MyTable.GetRecords(folderItems, SQLStatement);
                // EOF right after GetRecords means no rows came back, and the grid then keeps no
                // columns.
                if (!MyRecordsR.EOF)
                {
                    // Puts the cursor on the first record before RecordsetFill copies the rows
                    // into the table.
                    MyRecordsR.MoveFirst();
                    System.Data.DataTable MyTable = new System.Data.DataTable("Accounts");
                    System.Data.OleDb.OleDbDataAdapter dbAdapter = new System.Data.OleDb.OleDbDataAdapter();
                    RecordsetFill(MyTable, MyRecordsR);
                    // Binding generates one grid column per table column, which is what makes
                    // Columns[0] to Columns[7] exist below.
                    AccountGrid.DataSource = MyTable;

                    //Now we'll set column manipulations.
                    AccountGrid.Columns[0].HeaderText = "Company";
                    // Fill mode shares the grid width among the visible columns, and WrapMode
                    // False keeps each cell on one line.
                    AccountGrid.Columns[0].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[0].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    // Setting Name lets this column be found by name rather than by position.
                    AccountGrid.Columns[0].Name = "Company";

                    // BringToFront is repeated at the end of the method so the grid is raised even
                    // when no rows were found.
                    AccountGrid.BringToFront();

                    AccountGrid.Columns[1].HeaderText = "Phone";
                    AccountGrid.Columns[1].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[1].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    AccountGrid.Columns[1].Name = "Phone";

                    AccountGrid.Columns[2].HeaderText = "City";
                    AccountGrid.Columns[2].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[2].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    AccountGrid.Columns[2].Name = "City";

                    AccountGrid.Columns[3].HeaderText = "State";
                    AccountGrid.Columns[3].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[3].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    AccountGrid.Columns[3].Name = "State";

                    AccountGrid.Columns[4].HeaderText = "Type";
                    AccountGrid.Columns[4].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[4].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    AccountGrid.Columns[4].Name = "Type";

                    AccountGrid.Columns[5].HeaderText = "Status";
                    AccountGrid.Columns[5].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[5].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    AccountGrid.Columns[5].Name = "Status";

                    AccountGrid.Columns[6].HeaderText = "EntryID";
                    AccountGrid.Columns[6].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    AccountGrid.Columns[6].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    // EntryID stays in the table but hidden, so each row still carries the
                    // identifier of its Outlook item.
                    AccountGrid.Columns[6].Visible = false;

                    // Subject is hidden too, leaving Company through Status as the visible
                    // columns.
                    AccountGrid.Columns[7].Name = "Subject";
                    AccountGrid.Columns[7].HeaderText = "Subject";
                    AccountGrid.Columns[7].Visible = false;

                    // A ninth column is hidden if the table has one; when there are only eight,
                    // the out-of-range error is swallowed.
                    try { AccountGrid.Columns[8].Visible = false; }
                    catch { }
                }
            }
            // Runs on every path, so the grid is on top whether or not anything was loaded.
            AccountGrid.BringToFront();
        }
        /// <summary>
        /// Applies the same filtering rules as GetAccounts to the "Account Contacts" subfolder and
        /// shows the result in ContactGrid. There is no try here, so an error while finding the
        /// subfolder or reading or restricting its items reaches the caller.
        /// </summary>
        private void GetContacts(Outlook.Folder HostFolder, Int16 Days)
        {
            // The as cast yields null when the entry is not an Outlook.Folder, and MyFolder.Items
            // below would then throw.
            Outlook.Folder MyFolder = HostFolder.Folders["Account Contacts"] as Outlook.Folder;

            //Declare variables to hold temporary values in.
            Outlook.Items folderItems = null;

            ContactGrid.Columns.Clear();
            // Overwrites the shared _expiryDate and MyDasl fields that GetAccounts also sets, with
            // the same Days rules.
            _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
            MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + (WhoAmI ?? "").Replace("'", "''") + "%'";
            if (Days > 365) { MyDasl = "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + (WhoAmI ?? "").Replace("'", "''") + "%'"; }
            if (Days == 0)
            {
                folderItems = MyFolder.Items;
            }
            else
            {
                // Restrict returns a new filtered collection; MyFolder.Items itself is left
                // unchanged.
                folderItems = MyFolder.Items.Restrict(MyDasl);
            }

            // An empty result leaves ContactGrid with no columns, since they were cleared above.
            if (folderItems.Count != 0)
            {
                folderItems.Sort("[Subject]", true);

                // Plain property names are selected here in the order FullName, CompanyName, city,
                // state, business phone, mobile phone, EntryID, Subject, which the headers below
                // assume by index; the rows are ordered by FullName.
                string SQLStatement = "SELECT FullName, CompanyName, BusinessAddressCity, BusinessAddressState, BusinessTelephoneNumber, MobileTelephoneNumber , EntryID, Subject from Folder order by FullName";
                ADODB.Recordset MyRecordsC = new ADODB.Recordset();

                MyRecordsC = SalesOutlookCRM.MyTable.GetRecords(folderItems, SQLStatement);
                if (!MyRecordsC.EOF)
                {
                    MyRecordsC.MoveFirst();
                    System.Data.DataTable MyTable = new System.Data.DataTable("Contacts");
                    System.Data.OleDb.OleDbDataAdapter dbAdapter = new System.Data.OleDb.OleDbDataAdapter();
                    RecordsetFill(MyTable, MyRecordsC);

                    // Here the theme is applied after RecordsetFill but still before binding,
                    // which keeps the RowTemplate colours effective for the new rows.
                    masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
                    var Theme = masterKey.GetValue("Theme", "Light").ToString();
                    if (Theme == "Light")
                    {
                        ContactGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                        ContactGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue;
                        ContactGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                        ContactGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                    }
                    else
                    {
                        ContactGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White;
                        ContactGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Black;
                        ContactGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.Black;
                        ContactGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.White;
                    }

                    ContactGrid.RowHeadersVisible = false;

                    // The columns below get header texts by index; unlike the accounts grid, only
                    // Subject is also given a Name.
                    ContactGrid.DataSource = MyTable;

                    //Now we'll set column manipulations.
                    ContactGrid.Columns[0].HeaderText = "Contact Name";
                    // Fill mode shares the width among visible columns, and WrapMode False keeps
                    // each cell on one line.
                    ContactGrid.Columns[0].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[0].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;

                    ContactGrid.BringToFront();

                    ContactGrid.Columns[1].HeaderText = "Company";
                    ContactGrid.Columns[1].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[1].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;

                    ContactGrid.Columns[2].HeaderText = "City";
                    ContactGrid.Columns[2].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[2].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;

                    ContactGrid.Columns[3].HeaderText = "State";
                    ContactGrid.Columns[3].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[3].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;

                    ContactGrid.Columns[4].HeaderText = "Phone";
                    ContactGrid.Columns[4].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[4].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;

                    ContactGrid.Columns[5].HeaderText = "Mobile";
                    ContactGrid.Columns[5].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[5].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;

                    ContactGrid.Columns[6].HeaderText = "EntryID";
                    ContactGrid.Columns[6].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    ContactGrid.Columns[6].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    // EntryID is kept hidden so each row still carries the identifier of its
                    // Outlook item.
                    ContactGrid.Columns[6].Visible = false;

                    ContactGrid.Columns[7].Name = "Subject";
                    ContactGrid.Columns[7].HeaderText = "Subject";
                    ContactGrid.Columns[7].Visible = false;

                    // As in the accounts grid, a ninth column is hidden only if present, and the
                    // out-of-range error is swallowed otherwise.
                    try { ContactGrid.Columns[8].Visible = false; }
                    catch { }
                }
            }
            // Raised on every path, including when no contacts matched.
            ContactGrid.BringToFront();
        }
        /// <summary>
        /// Loads the "Opportunities" subfolder into OpportunityGrid with the same Days and manager
        /// filter. The SQL statement used depends on how the TotalPurchase field is typed on the
        /// first item, and the rows are ordered by last modification time, newest first.
        /// </summary>
        private void GetOpportunities(Outlook.Folder HostFolder, Int16 Days)
        {
            // The as cast yields null when the entry is not an Outlook.Folder, and MyFolder.Items
            // below would then throw.
            Outlook.Folder MyFolder = (HostFolder.Folders["Opportunities"] as Outlook.Folder);

            //Declare variables to hold temporary values in.
            Outlook.Items folderItems = null;

            // Clearing first means an empty result leaves the grid without the previous
            // opportunities.
            OpportunityGrid.Columns.Clear();
            _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
            MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + (WhoAmI ?? "").Replace("'", "''") + "%'";
            if (Days > 365) { MyDasl = "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + (WhoAmI ?? "").Replace("'", "''") + "%'"; }
            // Zero skips Restrict, so no date or manager test is applied.
            if (Days == 0)
            {
                folderItems = MyFolder.Items;
            }
            else
            {
                folderItems = MyFolder.Items.Restrict(MyDasl);
            }

            // folderItems[1] below relies on this check, since Outlook item collections start at index 1.
            if (folderItems.Count != 0)
            {
                // Sorting by Subject decides which item lands at index 1, and so which item's
                // TotalPurchase type chooses the statement below.
                folderItems.Sort("[Subject]", true);

                //Determine TotalPurchase Custom Field type
                Outlook.PostItem firstItem = folderItems[1];
                // This is the default statement; its column order Name, Status, CurrentStage,
                // Amount, ExpectedClose, Company, Contact, State, EntryID, Subject is what
                // Columns[0] to Columns[9] below rely on. The first item must be a PostItem
                // carrying a TotalPurchase user property for the type test below to run.
                string SQLStatement = "SELECT \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Opportunity%20Name\" As Name, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Opportunity%20Status\" As Status,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Current%20Stage\" As CurrentStage,   \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/TotalPurchase/0x00000006\" As Amount,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Expected Close Date/0x00000040\" As ExpectedClose, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name\" As Company,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Contact%20Name\" As Contact,\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/StateAddressInfo\" As State, EntryID,Subject from Folder order by LastModificationTime desc";

                //Select decimal type based on Opportunity custom field
                if (firstItem.UserProperties["TotalPurchase"].Type.ToString() == "olNumber")
                {
                    // This statement is the same apart from the type suffix on TotalPurchase and
                    // is used when the first item declares TotalPurchase as olNumber. The choice
                    // is made once for the whole folder.
                    SQLStatement = "SELECT \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Opportunity%20Name\" As Name, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Opportunity%20Status\" As Status,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Current%20Stage\" As CurrentStage,   \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/TotalPurchase/0x00000005\" As Amount,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Expected Close Date/0x00000040\" As ExpectedClose, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name\" As Company,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Contact%20Name\" As Contact,\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/StateAddressInfo\" As State, EntryID,Subject from Folder order by LastModificationTime desc";

                }
                // Drops the local reference to the COM item once its type has been read.
                firstItem = null;
                ADODB.Recordset MyRecordsO = new ADODB.Recordset();

                // GetRecords runs the chosen statement against the sorted items; EOF on return
                // means no opportunities, and the grid then keeps no columns.
                MyRecordsO = SalesOutlookCRM.MyTable.GetRecords(folderItems, SQLStatement);
                if (!MyRecordsO.EOF)
                {
                    MyRecordsO.MoveFirst();
                    System.Data.DataTable MyTable = new System.Data.DataTable("Opportunities");
                    System.Data.OleDb.OleDbDataAdapter dbAdapter = new System.Data.OleDb.OleDbDataAdapter();
                    RecordsetFill(MyTable, MyRecordsO);
                    // The theme is applied after the fill but before binding, so RowTemplate
                    // colours reach the rows created by the binding.
                    masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
                    var Theme = masterKey.GetValue("Theme", "Light").ToString();
                    if (Theme == "Light")
                    {
                        OpportunityGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                        OpportunityGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue;
                        OpportunityGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                        OpportunityGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                    }
                    else
                    {
                        OpportunityGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White;
                        OpportunityGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Black;
                        OpportunityGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.Black;
                        OpportunityGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.White;
                    }
                    OpportunityGrid.RowHeadersVisible = false;

                    // Binding generates one grid column per SELECT field, giving Columns[0] to
                    // Columns[9] below.
                    OpportunityGrid.DataSource = MyTable;
                    //Now we'll set column manipulations.
                    OpportunityGrid.Columns[0].HeaderText = "Opportunity Name";
                    OpportunityGrid.Columns[0].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[0].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[0].Name = "Name";


                    OpportunityGrid.Columns[1].HeaderText = "Status";
                    OpportunityGrid.Columns[1].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[1].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[1].Name = "Status";


                    OpportunityGrid.Columns[2].HeaderText = "Current Stage";
                    OpportunityGrid.Columns[2].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[2].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[2].Name = "CurrentStage";

                    OpportunityGrid.Columns[3].HeaderText = "Amount";
                    OpportunityGrid.Columns[3].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[3].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[3].Name = "Amount";
                    // "c" shows Amount as currency in the current culture; for example, 1500
                    // appears as $1,500.00 under en-US.
                    OpportunityGrid.Columns[3].DefaultCellStyle.Format = "c";

                    OpportunityGrid.Columns[4].HeaderText = "Expected Close Date";
                    OpportunityGrid.Columns[4].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[4].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    // "d" shows ExpectedClose as a short date without its time part.
                    OpportunityGrid.Columns[4].DefaultCellStyle.Format = "d";
                    OpportunityGrid.Columns[4].Name = "CloseDate";

                    OpportunityGrid.Columns[5].HeaderText = "Account";
                    OpportunityGrid.Columns[5].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[5].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[5].Name = "Account";

                    OpportunityGrid.Columns[6].HeaderText = "Contact";
                    OpportunityGrid.Columns[6].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[6].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[6].Name = "Contact";

                    OpportunityGrid.Columns[7].HeaderText = "State";
                    OpportunityGrid.Columns[7].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[7].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    OpportunityGrid.Columns[7].Name = "State";

                    OpportunityGrid.Columns[8].HeaderText = "EntryID";
                    OpportunityGrid.Columns[8].AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
                    OpportunityGrid.Columns[8].DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
                    // EntryID is kept hidden so each row still carries the identifier of its
                    // Outlook item.
                    OpportunityGrid.Columns[8].Visible = false;

                    OpportunityGrid.Columns[9].Name = "Subject";
                    OpportunityGrid.Columns[9].HeaderText = "Subject";
                    OpportunityGrid.Columns[9].Visible = false;

                    // An eleventh column is hidden if the table has one, and the out-of-range
                    // error is swallowed when it does not.
                    try { OpportunityGrid.Columns[10].Visible = false; }
                    catch { }

                }
            }
            // Raised on every path, including when no opportunities matched.
            OpportunityGrid.BringToFront();
        }
    }
}
