/*
 * Loads four grids on the form from Outlook folders: documents, reports, leads and
 * customer-service inquiries. The documents, leads and customer-service loaders share one path:
 * build a DASL filter from a look-back window in days and the current user's name, restrict the
 * folder's items, turn them into an ADODB recordset through MyTable.GetRecords, copy that into a
 * DataTable with RecordsetFill, then bind and label the grid. Each loader reads the Theme value
 * under HKCU\SOFTWARE\SalesOutlook, where "Light" picks the light colours and any other value the
 * dark ones. The form fields MyDasl, _expiryDate and masterKey are overwritten on every call, so
 * they only hold the last loader's values. Reports skip the recordset step and add rows directly.
 */
using System;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using MetroFramework;
using MetroFramework.Forms;
using System.Data;
using Microsoft;
using System.Drawing;
using System.Data.OleDb;
using System.Security.Policy;
using System.Drawing.Printing;
using System.Drawing.Imaging;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Days sets the look-back window. 0 loads every item in the folder unfiltered, 1 to 365
        /// filters by modification date and account manager, and above 365 keeps only the
        /// account-manager test. Unlike the leads and customer-service loaders, this method has no
        /// try/catch, so Outlook or grid exceptions reach the caller.
        /// </summary>
        private void GetDocuments(Folder HostFolder, short Days)
        {
            // The "Documents" subfolder is looked up directly under HostFolder, so a host without
            // it fails here before the grid is touched.
            Folder DocumentFolder = HostFolder.Folders["Documents"] as Folder;
            Items myItems = null;
            // Columns are cleared before querying so the column setup below starts from the fresh
            // DataTable; when nothing matches, the grid keeps no columns.
            DocumentGrid.Columns.Clear();

            // Example: Days = 30 puts _expiryDate 30 days before now, and DAV:getlastmodified must
            // be on or after it. The date is concatenated with DateTime's default ToString, so it
            // appears in the current culture's format.
            _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
            // Like '%...%' is a substring match, so the Account Manager property only has to
            // contain WhoAmI. EscapeDaslValue doubles quotes so the name cannot end the quoted
            // literal early.
            MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'";
            // Above a year the date test is dropped entirely, e.g. Days = 400 gives a filter on
            // the manager alone, even though _expiryDate was still computed.
            if (Days > 365)
            {
                MyDasl = "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'"; // Active Clients
            }
            // For Days == 0, MyDasl is built but never applied; the raw folder item collection is
            // used.
            if (Days == 0)
            {
                myItems = DocumentFolder.Items;
            }
            else
            {

                myItems = DocumentFolder.Items.Restrict(MyDasl);
            }

            // With no items the method skips binding and only brings the grid forward.
            if (myItems.Count != 0)
            {
                // Passing true sorts descending by subject before the collection is handed to
                // GetRecords.
                myItems.Sort("[Subject]", true);
                // The SELECT order fixes the DataTable column order, and Columns[0] to Columns[7]
                // below are set up by position against it, so reordering or adding fields here
                // means renumbering that block. Named properties are addressed by their schema
                // paths and renamed with As; EntryID is kept as the row's link back to the Outlook
                // item.
                string vSql = "SELECT Subject, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/DocumentType\" As Type, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name\" As Company,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Contact%20Name\" As Contact,   LastModificationTime as Modified, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountCity\" As City,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AccountState\" As State, EntryID from Folder order by LastModificationTime desc";

                ADODB.Recordset rs = new ADODB.Recordset();
                // The recordset returned by GetRecords replaces the one just constructed.
                rs = MyTable.GetRecords(myItems, vSql);

                // EOF on a fresh recordset means no rows came back, and the grid is then left
                // unbound.
                if (!rs.EOF)
                {
                    // Rewinds to the first record so RecordsetFill copies every row.
                    rs.MoveFirst();
                    DataTable dt = new DataTable("Documents");
                    OleDbDataAdapter dbAdapter = new OleDbDataAdapter();
                    RecordsetFill(dt, rs);

                    // CreateSubKey opens the key, or creates it if absent, so the read always has
                    // a key; a missing Theme value falls back to "Light".
                    masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
                    string vTheme = masterKey.GetValue("Theme", "Light").ToString();
                    if (vTheme == "Light")
                    {
                        DocumentGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black;
                        DocumentGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSteelBlue;
                        // RowTemplate only affects rows created afterwards, which is why the
                        // colours are set before DataSource generates the rows.
                        DocumentGrid.RowTemplate.DefaultCellStyle.BackColor = Color.White;
                        DocumentGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.Black;
                    }
                    else
                    {
                        DocumentGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White;
                        DocumentGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.Black;
                        DocumentGrid.RowTemplate.DefaultCellStyle.BackColor = Color.Black;
                        DocumentGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.White;
                    }

                    DocumentGrid.RowHeadersVisible = false;
                    // Binding auto-generates one column per DataTable column, which is what makes
                    // the positional Columns[n] access below valid.
                    DocumentGrid.DataSource = dt;
                    DocumentGrid.BringToFront();
                    this.DocumentGrid.Columns[0].HeaderText = "Document Name";
                    this.DocumentGrid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[0].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    // Giving columns a Name lets cells be addressed by name (e.g. Cells["Name"])
                    // rather than by index.
                    this.DocumentGrid.Columns[0].Name = "Name";
                    this.DocumentGrid.Columns[1].HeaderText = "Type";
                    this.DocumentGrid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[1].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    this.DocumentGrid.Columns[1].Name = "Type";
                    this.DocumentGrid.Columns[2].HeaderText = "Company";
                    this.DocumentGrid.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[2].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    this.DocumentGrid.Columns[2].Name = "Company";
                    this.DocumentGrid.Columns[3].HeaderText = "Contact";
                    this.DocumentGrid.Columns[3].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[3].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    this.DocumentGrid.Columns[3].Name = "Contact";
                    this.DocumentGrid.Columns[4].HeaderText = "Modified";
                    this.DocumentGrid.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[4].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    this.DocumentGrid.Columns[4].Name = "Modified";
                    this.DocumentGrid.Columns[5].HeaderText = "City";
                    this.DocumentGrid.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[5].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    this.DocumentGrid.Columns[5].Name = "City";
                    this.DocumentGrid.Columns[6].HeaderText = "State";
                    this.DocumentGrid.Columns[6].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[6].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    this.DocumentGrid.Columns[6].Name = "State";
                    this.DocumentGrid.Columns[7].HeaderText = "EntryID";
                    this.DocumentGrid.Columns[7].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                    this.DocumentGrid.Columns[7].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                    // EntryID stays in the row data but hidden, so a selected row still carries
                    // the Outlook item's identifier.
                    this.DocumentGrid.Columns[7].Visible = false;
                    try
                    {
                        // A ninth column exists only if RecordsetFill produced more than the eight
                        // selected fields; otherwise the out-of-range index throws and the empty
                        // catch ignores it.
                        this.DocumentGrid.Columns[8].Visible = false;
                    }
                    catch
                    {
                    }
                }
            }
            // Runs whether or not rows were found, so the grid is always shown after a call.
            DocumentGrid.BringToFront();
        }

        /// <summary>
        /// Lists report items whose subject contains ".xls" anywhere, which also matches ".xlsx" or
        /// ".xlsm". There is no date or owner filter and no try/catch.
        /// </summary>
        private void GetReports(Folder HostFolder)
        {
            Folder ReportsFolder = HostFolder.Folders["Reports"] as Folder;
            MyDasl = "@SQL=\"urn:schemas:httpmail:subject\" Like '%.xls%'";
            Items myItems = ReportsFolder.Items.Restrict(MyDasl);
            // false sorts the reports ascending by subject, and the rows are added in that order.
            myItems.Sort("[Subject]", false);

            masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
            string vTheme = masterKey.GetValue("Theme", "Light").ToString();
            if (vTheme == "Light")
            {
                this.ReportGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black;
                this.ReportGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSteelBlue;
                this.ReportGrid.RowTemplate.DefaultCellStyle.BackColor = Color.White;
                this.ReportGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.Black;
            }
            else
            {
                this.ReportGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White;
                this.ReportGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.Black;
                this.ReportGrid.RowTemplate.DefaultCellStyle.BackColor = Color.Black;
                this.ReportGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.White;
            }
            ReportGrid.RowHeadersVisible = false;
            // Rows are cleared rather than columns, so this grid relies on its existing columns;
            // each Add fills the first two with the subject and EntryID.
            ReportGrid.Rows.Clear();

            // The foreach casts every item to DocumentItem, so any other item type in the folder
            // throws InvalidCastException and stops the listing part way.
            foreach (Microsoft.Office.Interop.Outlook.DocumentItem Report in myItems)
            {
                { this.ReportGrid.Rows.Add(new object[] { Report.Subject, Report.EntryID }); };
            }
            ReportGrid.BringToFront();
        }

        /// <summary>
        /// Same filter rules as GetDocuments, but every exception is swallowed by the outer catch,
        /// so a failure leaves the grid as far as it got with no message.
        /// </summary>
        private void GetLeads(Folder HostFolder, short Days)
        {
            try
            {
                // Leads are read from a sibling of HostFolder (its parent's "Leads" folder), not a
                // child. If that lookup throws, the catch runs before Columns.Clear, so the
                // previous grid stays intact.
                Folder LeadsFolder = HostFolder.Parent.Folders["Leads"] as Folder;
                Items myItems = null;
                LeadGrid.Columns.Clear();

                _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
                // Same filter as in GetDocuments: the modification-date cutoff plus the
                // account-manager substring match, both applied only when 1 <= Days <= 365.
                MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'";
                if (Days > 365)
                {
                    MyDasl = "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'"; // Active Clients
                }
                if (Days == 0)
                {
                    myItems = LeadsFolder.Items;
                }
                else
                {
                    // Restrict returns a filtered Items collection; the folder's own collection is
                    // not changed.
                    myItems = LeadsFolder.Items.Restrict(MyDasl);
                }

                if (myItems.Count != 0)
                {
                    myItems.Sort("[Subject]", true);
                    // Built-in contact properties are selected by name, ordered by FullName.
                    // Positions 0 to 8 here map to the column block below, with Body becoming the
                    // Notes column and Subject the hidden ninth.
                    string vSql = "SELECT FullName, CompanyName, BusinessAddressCity, BusinessAddressState, BusinessTelephoneNumber, MobileTelephoneNumber ,Body, EntryID, Subject from Folder order by FullName";

                    ADODB.Recordset rs = new ADODB.Recordset();
                    rs = MyTable.GetRecords(myItems, vSql);

                    if (!rs.EOF)
                    {
                        rs.MoveFirst();
                        DataTable dt = new DataTable("Contacts");
                        OleDbDataAdapter dbAdapter = new OleDbDataAdapter();
                        // Rows are copied into the DataTable before the theme is applied, but
                        // binding still happens after the RowTemplate colours are set.
                        RecordsetFill(dt, rs);

                        masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
                        string vTheme = masterKey.GetValue("Theme", "Light").ToString();
                        if (vTheme == "Light")
                        {
                            LeadGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black;
                            LeadGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSteelBlue;
                            LeadGrid.RowTemplate.DefaultCellStyle.BackColor = Color.White;
                            LeadGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.Black;
                        }
                        else
                        {
                            LeadGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White;
                            LeadGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.Black;
                            LeadGrid.RowTemplate.DefaultCellStyle.BackColor = Color.Black;
                            LeadGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.White;
                        }

                        LeadGrid.RowHeadersVisible = false;
                        LeadGrid.DataSource = dt;
                        this.LeadGrid.Columns[0].HeaderText = "Contact Name";
                        this.LeadGrid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[0].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        LeadGrid.BringToFront();

                        this.LeadGrid.Columns[1].HeaderText = "Company";
                        this.LeadGrid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[1].DefaultCellStyle.WrapMode = DataGridViewTriState.False;

                        this.LeadGrid.Columns[2].HeaderText = "City";
                        this.LeadGrid.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[2].DefaultCellStyle.WrapMode = DataGridViewTriState.False;

                        this.LeadGrid.Columns[3].HeaderText = "State";
                        this.LeadGrid.Columns[3].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[3].DefaultCellStyle.WrapMode = DataGridViewTriState.False;

                        this.LeadGrid.Columns[4].HeaderText = "Phone";
                        this.LeadGrid.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[4].DefaultCellStyle.WrapMode = DataGridViewTriState.False;

                        this.LeadGrid.Columns[5].HeaderText = "Mobile";
                        this.LeadGrid.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[5].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        this.LeadGrid.Columns[6].HeaderText = "Notes";
                        // Notes uses None instead of Fill, so long bodies keep their column width
                        // instead of competing with the other columns for space, and wrapping
                        // stays off.
                        this.LeadGrid.Columns[6].AutoSizeMode = DataGridViewAutoSizeColumnMode.None;
                        this.LeadGrid.Columns[6].DefaultCellStyle.WrapMode = DataGridViewTriState.False;

                        this.LeadGrid.Columns[7].HeaderText = "EntryID";
                        this.LeadGrid.Columns[7].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.LeadGrid.Columns[7].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        // EntryID and Subject are hidden but kept so the row still holds the
                        // item's identifier and subject.
                        this.LeadGrid.Columns[7].Visible = false;

                        // Naming the column "Subject" lets this column be found by name even
                        // though it is not displayed.
                        this.LeadGrid.Columns[8].Name = "Subject";
                        this.LeadGrid.Columns[8].HeaderText = "Subject";
                        this.LeadGrid.Columns[8].Visible = false;

                        try
                        {
                            // A tenth column only exists if RecordsetFill adds one; the empty
                            // catch absorbs the index error when it does not.
                            this.LeadGrid.Columns[9].Visible = false;
                        }
                        catch
                        {
                        }

                    }
                }
                LeadGrid.BringToFront();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Loads customer-service inquiries with the same Days rules as the other loaders: 0 for
        /// all items, over 365 for the manager filter only, otherwise both filters. The whole body
        /// is wrapped in a catch that discards errors.
        /// </summary>
        private void GetCustomerService(Folder HostFolder, short Days)
        {
            try
            {
                _expiryDate = DateTime.Now - TimeSpan.FromDays(Days);
                MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'";
                Folder CustomerServiceFolder = HostFolder.Folders["Customer Service"] as Folder;
                CustomerServiceGrid.Columns.Clear();
                // MyDasl is rebuilt here with the same text as above, then possibly replaced by
                // the manager-only filter on the next line.
                MyDasl = "@SQL=\"DAV:getlastmodified\" >= '" + _expiryDate + "' AND \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'";
                Items myItems = null;
                if (Days > 365) { MyDasl = "@SQL=\"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager\" Like '%" + EscapeDaslValue(WhoAmI) + "%'"; } // Active Clients
                // Only a non-zero Days applies the filter; Days == 0 uses every item in the
                // folder.
                if (Days == 0) { myItems = CustomerServiceFolder.Items; } else { myItems = CustomerServiceFolder.Items.Restrict(MyDasl); }

                if (myItems.Count != 0)
                {
                    // false sorts ascending by the "[Modified]" field before the items are passed
                    // on; the SQL text below still asks for newest-first.
                    myItems.Sort("[Modified]", false);
                    // Inquiry type, status, assignee, company and contact come from named
                    // properties; Subject is shown as the issue. Seven fields map to Columns[0]
                    // through Columns[6].
                    string vSql = "SELECT \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Inquiry%20Type\" As Type, \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/InquiryStatus\" As Status,Subject,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/AssignedTo\" As AssignedTo,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name\" As Company,  \"http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Contact%20Name\" As Contact, EntryID from Folder order by LastModificationTime desc";

                    ADODB.Recordset rs = new ADODB.Recordset();
                    rs = MyTable.GetRecords(myItems, vSql);

                    if (!rs.EOF)
                    {
                        rs.MoveFirst();

                        // Here the theme is applied before the DataTable exists, which still
                        // precedes binding, so new rows pick up the template colours.
                        masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook");
                        string vTheme = masterKey.GetValue("Theme", "Light").ToString();
                        if (vTheme == "Light")
                        {
                            this.CustomerServiceGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black;
                            this.CustomerServiceGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.LightSteelBlue;
                            this.CustomerServiceGrid.RowTemplate.DefaultCellStyle.BackColor = Color.White;
                            this.CustomerServiceGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.Black;
                        }
                        else
                        {
                            this.CustomerServiceGrid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White;
                            this.CustomerServiceGrid.ColumnHeadersDefaultCellStyle.BackColor = Color.Black;
                            this.CustomerServiceGrid.RowTemplate.DefaultCellStyle.BackColor = Color.Black;
                            this.CustomerServiceGrid.RowTemplate.DefaultCellStyle.ForeColor = Color.White;
                        }
                        CustomerServiceGrid.RowHeadersVisible = false;
                        DataTable dt = new DataTable("CustomerService");
                        OleDbDataAdapter dbAdapter = new OleDbDataAdapter();
                        RecordsetFill(dt, rs);
                        // Binding creates the seven columns addressed by index below.
                        CustomerServiceGrid.DataSource = dt;
                        this.CustomerServiceGrid.Columns[0].HeaderText = "Type";
                        this.CustomerServiceGrid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[0].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        this.CustomerServiceGrid.Columns[0].Name = "Type";
                        CustomerServiceGrid.BringToFront();

                        this.CustomerServiceGrid.Columns[1].HeaderText = "Status";
                        this.CustomerServiceGrid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[1].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        this.CustomerServiceGrid.Columns[1].Name = "Status";

                        this.CustomerServiceGrid.Columns[2].HeaderText = "Issue";
                        this.CustomerServiceGrid.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[2].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        // The visible header says "Issue" while the Name stays "Subject", so name
                        // lookups use the property name, not the header.
                        this.CustomerServiceGrid.Columns[2].Name = "Subject";

                        this.CustomerServiceGrid.Columns[3].HeaderText = "Assigned To";
                        this.CustomerServiceGrid.Columns[3].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[3].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        this.CustomerServiceGrid.Columns[3].Name = "AssignedTo";

                        this.CustomerServiceGrid.Columns[4].HeaderText = "Company";
                        this.CustomerServiceGrid.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[4].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        this.CustomerServiceGrid.Columns[4].Name = "Company";

                        this.CustomerServiceGrid.Columns[5].HeaderText = "Contact";
                        this.CustomerServiceGrid.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[5].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        this.CustomerServiceGrid.Columns[5].Name = "Contact";

                        this.CustomerServiceGrid.Columns[6].HeaderText = "EntryID";
                        this.CustomerServiceGrid.Columns[6].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                        this.CustomerServiceGrid.Columns[6].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
                        // EntryID is hidden but kept, so each row still links back to its Outlook
                        // item.
                        this.CustomerServiceGrid.Columns[6].Visible = false;
                        try
                        {
                            // Index 8 is a ninth column, which exists only if RecordsetFill
                            // produces that many; otherwise the throw is swallowed.
                            this.CustomerServiceGrid.Columns[8].Visible = false;
                        }

                        catch
                        {
                        }
                    }
                }
                CustomerServiceGrid.BringToFront();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Prepares a value for embedding in a single-quoted DASL literal by doubling each
        /// apostrophe, e.g. O'Neil becomes O''Neil, so the quote does not end the literal early. A
        /// null input is returned as null.
        /// </summary>
        private static string EscapeDaslValue(string value)
        {
            return value == null ? null : value.Replace("'", "''");
        }
    }
}
