/*
 * Searches and displays CRM contacts kept in Outlook folders, and filters the form's grids by the
 * search box text. metroLink2_Click reads the folder and store IDs from the registry, runs a
 * late-bound contact picker and opens the chosen contact. comboBox1_SelectedIndexChanged_1 loads
 * the "Account Contacts" folder into ContactGrid through an ADODB Recordset. txtSearch_TextChanged
 * calls SearchGrid, which sets a RowFilter on the DataTable behind the grid of the selected tab.
 * The FolderID, StoreID and HostFolder fields are shared between these handlers, so the last
 * assignment wins.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using Application = Microsoft.Office.Interop.Outlook.Application;
using DataTable = System.Data.DataTable;
using System.Drawing.Drawing2D;
using ADODB;
using MetroFramework.Controls;
using MetroFramework.Forms;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        private void metroLink2_Click(object sender, EventArgs e)
        {
            Microsoft.Win32.RegistryKey reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
            // Assigns the shared FolderID and StoreID fields, which the contacts loader also
            // passes to GetFolderFromID.
            FolderID = reg.GetValue("AccountProfileFolderID").ToString();
            StoreID = reg.GetValue("SalesOutlookStoreID").ToString();
            var ns = new Application().Session;
            HostFolder = ns.GetFolderFromID(FolderID, StoreID) as Folder;
            var contactsFolder = HostFolder.Folders["Account Contacts"] as Folder;

            string myEntryID = contactsFolder.EntryID;
            // Late binding through dynamic means the members used below (ContactFolderID, StoreID,
            // searchany, DialogCancel, slist) are resolved only at run time.
            dynamic list = Microsoft.VisualBasic.Interaction.CreateObject("ContactList.List");
            list.ContactFolderID = FolderID;
            list.StoreID = StoreID;
            list.searchany("Search Contacts", "Contact List");
         
            // The picker signals cancellation through DialogCancel. When it is true nothing is
            // opened.
            bool PopUpCancel = list.DialogCancel;
            
            if (PopUpCancel == false)
            {
                // An empty name in the first row and an empty slist (IndexOutOfRangeException)
                // produce the same message and return.
                try
                {
                    
                    if (list.slist[0, 0] == "")
                    {
                        MessageBox.Show("Name Cannot be Blank, Try Again", "SalesOutlook");
                        return;
                    }
                }
                catch(IndexOutOfRangeException)
                {
                    MessageBox.Show("Name Cannot be Blank, Try Again", "SalesOutlook");
                    return;

                }
                // Column 7 of the first selected row holds the Outlook EntryID. It is looked up in
                // the same store that was passed to the picker.
                string sContactItemId = list.slist[0, 7];
                ContactItem contact = ns.GetItemFromID(sContactItemId, StoreID);
                // Display(false) opens the inspector without blocking this form.
                contact.Display(false);
                contact = null;
          }
            ns = null;

        }

        /// <summary>
        /// Rebuilds ContactGrid from the "Account Contacts" subfolder. It uses whatever FolderID
        /// and StoreID are currently set, while a ShowMessage window stays visible during the load.
        /// </summary>
        private void comboBox1_SelectedIndexChanged_1(object sender, EventArgs e)
        {
            ShowMessage page = new ShowMessage();
            page.Show();
            // Refresh paints the message window before the slow COM and Recordset work below runs
            // on the same thread.
            page.Refresh();
            HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Folder;
            var contactsFolder = HostFolder.Folders["Account Contacts"] as Folder;
            

            Items Items = contactsFolder.Items;
            // Passing true sorts descending by Subject. The SQL text also carries its own "order
            // by FullName".
            Items.Sort("[Subject]", true);

            string strSQL = "SELECT FullName, CompanyName, BusinessAddressCity, BusinessAddressState, BusinessTelephoneNumber, MobileTelephoneNumber , EntryID, Subject from Folder order by FullName";
            Recordset addedItemsRecords = new Recordset();
            addedItemsRecords = MyTable.GetRecords(Items, strSQL);
            // Moving to the first record positions the cursor before the rows are copied.
            addedItemsRecords.MoveFirst();//before call any operation like copyrecords we should move to first record to move iterator
            DataTable dt = new DataTable("Contacts");

            OleDbDataAdapter adapter = new OleDbDataAdapter();

            RecordsetFill(dt, addedItemsRecords);//copy recordsfrom recordset to datatable
            // Clearing the columns first drops any columns from an earlier binding, so the indices
            // below refer only to the new table.
            ContactGrid.Columns.Clear();
            ContactGrid.DataSource = dt;
            // The column indices follow the SELECT list order: 0 FullName, 1 CompanyName, 2 City,
            // 3 State, 4 business phone, 5 mobile, 6 EntryID, 7 Subject.
            ContactGrid.Columns[0].HeaderText = "Contact Name";
            // Columns 0 and 7 are given names so they can be looked up as "FullName" and "Subject"
            // rather than by position.
            ContactGrid.Columns[0].Name = "FullName";
            ContactGrid.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[0].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            ContactGrid.BringToFront();
            ContactGrid.Columns[1].HeaderText = "Company";
            ContactGrid.Columns[1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[1].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            ContactGrid.Columns[2].HeaderText = "City";
            ContactGrid.Columns[2].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[2].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            ContactGrid.Columns[3].HeaderText = "State";
            ContactGrid.Columns[3].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[3].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            ContactGrid.Columns[4].HeaderText = "Phone";
            ContactGrid.Columns[4].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[4].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            ContactGrid.Columns[5].HeaderText = "Mobile";
            ContactGrid.Columns[5].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[5].DefaultCellStyle.WrapMode = DataGridViewTriState.False;

            ContactGrid.Columns[6].HeaderText = "EntryID";
            ContactGrid.Columns[6].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            ContactGrid.Columns[6].DefaultCellStyle.WrapMode = DataGridViewTriState.False;
            // EntryID stays bound but hidden, so a row's Outlook item can still be found without
            // showing the long ID.
            ContactGrid.Columns[6].Visible = false;

            ContactGrid.Columns[7].Name = "Subject";
            ContactGrid.Columns[7].HeaderText = "SubJect";
            ContactGrid.Columns[7].Visible = false;

            page.Hide();
            page.Close();
            page.Dispose();
        }
        private void comboBox3_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
        private void DashBoard_Click_1(object sender, EventArgs e)
        {

        }
        private void tabPage1_Click(object sender, EventArgs e)
        {

        }

        private void metroGrid1_CellContentClick_1(object sender, DataGridViewCellEventArgs e)
        {

        }

        private void RIghtClick_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {

        }
        /// <summary>
        /// Makes user text literal inside a DataView LIKE pattern. The characters [, ], * and % are
        /// each wrapped in brackets, and a single quote is doubled so it cannot end the string
        /// literal. For example, O'Neil 50% becomes O''Neil 50[%].
        /// </summary>
        private static string EscapeFilterValue(string value)
        {
            var sb = new System.Text.StringBuilder(value.Length);
            foreach (char c in value)
            {
                // Escaping follows the character order. For "a*b" the result is "a[*]b", and an
                // empty input returns an empty string.
                if (c == '[' || c == ']' || c == '*' || c == '%')
                    sb.Append('[').Append(c).Append(']');
                else if (c == '\'')
                    sb.Append("''");
                else
                    sb.Append(c);
            }
            return sb.ToString();
        }
        /// <summary>
        /// Sets a case-insensitive-by-default substring filter on the grid of the selected tab. Tab
        /// 0 and any index above 7 are left unfiltered.
        /// </summary>
        private void SearchGrid()
        {
            TopMost = false;
            // Each case wraps the escaped, trimmed text in %…% and ORs several columns. The column
            // names must match the DataTable behind that grid, not the grid headers.
            switch (Tabs.SelectedIndex)
            {
                case 1:
                    // Each cast yields null when the grid is not bound to a DataTable, and a
                    // filter naming a missing column throws. Both exceptions are swallowed,
                    // leaving the previous filter in place.
                    try
                    {
                        (OpportunityGrid.DataSource as DataTable).DefaultView.RowFilter =
                       string.Format("Name like '%{0}%' OR Status like '%{0}%' OR Subject like '%{0}%' OR Company like '%{0}%'  OR Contact like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;
                case 2:
                    try
                    {
                        (LeadGrid.DataSource as DataTable).DefaultView.RowFilter =
                        string.Format("FullName like '%{0}%' OR CompanyName like '%{0}%' OR Subject like '%{0}%' OR BusinessAddressCity like '%{0}%'  OR BusinessAddressState like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;
                case 3:
                    // ContactGrid is filtered on City and State but not on the phone columns. A
                    // typed "Sm" becomes FullName like '%Sm%' OR ….
                    try
                    {
                        (ContactGrid.DataSource as DataTable).DefaultView.RowFilter =
                       string.Format("FullName like '%{0}%' OR CompanyName like '%{0}%' OR Subject like '%{0}%' OR BusinessAddressCity like '%{0}%'  OR BusinessAddressState like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;
                case 4:
                    try
                    {
                        (AccountGrid.DataSource as DataTable).DefaultView.RowFilter =
                       string.Format("Company like '%{0}%' OR Subject like '%{0}%' OR Phone like '%{0}%' OR City like '%{0}%' OR Status like '%{0}%' OR Type like '%{0}%' OR State like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;
                case 5:
                    try
                    {
                        (ActivityGrid.DataSource as DataTable).DefaultView.RowFilter =
                       string.Format("Contact like '%{0}%' OR Company like '%{0}%' OR Subject like '%{0}%' OR Type like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;
                case 6:
                    try
                    {
                        (CustomerServiceGrid.DataSource as DataTable).DefaultView.RowFilter =
                      string.Format("Contact like '%{0}%' OR Company like '%{0}%' OR Subject like '%{0}%' OR Status like '%{0}%' OR AssignedTo like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;
                case 7:
                    try
                    {
                        (DocumentGrid.DataSource as DataTable).DefaultView.RowFilter =
                      string.Format("Contact like '%{0}%' OR Company like '%{0}%' OR Subject like '%{0}%'", EscapeFilterValue(txtSearch.Text.Trim()));
                    }
                    catch
                    {

                    }
                    break;

            }

        }
        private void SearchMyContact()
        {




        }

        /// <summary>
        /// Refilters on every keystroke, so clearing the box yields '%%', which matches every row
        /// whose filtered columns are non-null.
        /// </summary>
        private void txtSearch_TextChanged(object sender, EventArgs e)
        {
            SearchGrid();
        }
    }
}
