/*
 * Handles the CRM form's tab switching, its contact actions and chart query setup, all talking to
 * Outlook through COM. A tab change reads the profile folder and store IDs from the registry,
 * reconnects to Outlook if the cached host folder no longer answers, and applies the search box
 * text as a row filter to the grid behind the selected tab. The contact actions read the EntryID
 * of the single selected contact row, open that contact, and create a new Customer Service post or
 * e-mail that is shown through a wrapper object created by ProgID. They rely on the shared olapp,
 * HostFolder, FolderID and StoreID fields. LoadCharts copies chart query text from the registry
 * into the chart table adapters.
 */
using System;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using System.Data;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using MetroFramework.Forms;
using MetroFramework.Components;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        private void Tabs_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Outlook is checked before any COM use, because both the reconnect probe and the
            // filters below depend on a live session.
            CheckOutlook();
            RegistryKey OCkey;
            // CreateSubKey opens the key with write access, or creates it. Both values must
            // already exist, since ToString is called on whatever GetValue returns.
            OCkey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
            FolderID = OCkey.GetValue("AccountProfileFolderID").ToString();
            StoreID = OCkey.GetValue("SalesOutlookStoreID").ToString();
            TopLevel = true;
            IsRefresh = true;
            // The grids are loaded only on the first tab change. Later changes only refilter the
            // data already bound.
            if (FirstRun == true)
            {
                LoadGrids();
                FirstRun = false;
            }
            // Reading the parent folder's item count is only a probe. If the cached COM folder is
            // stale and throws, the application object is recreated and the folder is found again
            // from the IDs just read, so those IDs must be loaded before this step.
            try
            {
                int parentItemCount = HostFolder.Parent.Items.Count; //test
            }
            catch
            {
                CheckOutlook();
                olapp = (Microsoft.Office.Interop.Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = (olapp.Session).GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
            }

            try
            {
                #region Tabs

                // Tab 0 shows the chart. Tabs 1 to 7 each hide it and filter one grid on its own
                // set of columns, always using the same search text.
                switch (Tabs.SelectedIndex)
                {
                    case 0:
                        ShowGraph.Visible = true;
                        break;


                    case 1:
                        ShowGraph.Visible = false;

                        int countOP = OpportunityGrid.Rows.Count;
                        // Each filter runs the LIKE match on the trimmed search text with single
                        // quotes doubled, so the text fits inside a quoted literal. For example, "
                        // O'Neil " becomes "O''Neil" and gives Name like '%O''Neil%' OR ... . Any
                        // failure, such as the grid not being bound to a DataTable, is ignored and
                        // the previous filter stays in place.
                        try
                        {
                            (OpportunityGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("Name like '%{0}%' OR Status like '%{0}%' OR Subject like '%{0}%' OR Company like '%{0}%'  OR Contact like '%{0}%'", txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;

                    case 2:
                        ShowGraph.Visible = false;

                        int countLS = LeadGrid.Rows.Count;
                        try
                        {
                            (LeadGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("FullName like '%{0}%' OR CompanyName like '%{0}%' OR Subject like '%{0}%' OR BusinessAddressCity like '%{0}%'  OR BusinessAddressState like '%{0}%'", txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;

                    case 3:
                        ShowGraph.Visible = false;

                        int countCt = ContactGrid.Rows.Count;
                        try
                        {
                            (ContactGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("FullName like '%{0}%' OR CompanyName like '%{0}%' OR Subject like '%{0}%' OR BusinessAddressCity like '%{0}%'  OR BusinessAddressState like '%{0}%'", txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;
                    case 4:
                        ShowGraph.Visible = false;

                        int countAc = AccountGrid.Rows.Count;
                        try
                        {
                            (AccountGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("Company like '%{0}%' OR Subject like '%{0}%' OR Phone like '%{0}%' OR City like '%{0}%' OR Status like '%{0}%' OR Type like '%{0}%' OR State like '%{0}%'", txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;
                    case 5:
                        ShowGraph.Visible = false;

                        int countAT = ActivityGrid.Rows.Count;
                        try
                        {
                            (ActivityGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("Contact like '%{0}%' OR Company like '%{0}%' OR Subject like '%{0}%' OR Type like '%{0}%'",
                                txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;

                    case 6:
                        ShowGraph.Visible = false;

                        int countCS = CustomerServiceGrid.Rows.Count;
                        try
                        {
                            (CustomerServiceGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("Contact like '%{0}%' OR Company like '%{0}%' OR Subject like '%{0}%' OR Status like '%{0}%' OR AssignedTo like '%{0}%'",
                                txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;

                    case 7:
                        ShowGraph.Visible = false;

                        int countDC = DocumentGrid.Rows.Count;
                        try
                        {
                            (DocumentGrid.DataSource as DataTable).DefaultView.RowFilter = string.Format("Contact like '%{0}%' OR Company like '%{0}%' OR Subject like '%{0}%'",
                                txtSearch.Text.Trim().Replace("'", "''"));
                        }
                        catch
                        {
                        }
                        break;

                }
                #endregion
            }
            catch
            {
                // An error that escapes the inner catches, such as one from reading SelectedIndex
                // or the grids, closes the form.
                Close();
            }
            // Records the search text that was current when the tab changed.
            mysearch = txtSearch.Text;
        }//end tabs_indexchanged


        private void txtSearch_Click(object sender, EventArgs e)
        {

        }

        private void NewContact_Click(object sender, EventArgs e)
        {
            RegistryKey OCkey;
            // OpenSubKey opens the key read-only here. The key and both values must exist, or the
            // dereferences that follow throw.
            OCkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
            string profileFolderID = OCkey.GetValue("AccountProfileFolderID").ToString();
            string profileStoreID = OCkey.GetValue("SalesOutlookStoreID").ToString();

            // The host folder is resolved again from the registry IDs rather than taken from the
            // cached field, so a new contact always goes to the configured profile folder.
            HostFolder = (olapp.Session).GetFolderFromID(profileFolderID, profileStoreID) as Microsoft.Office.Interop.Outlook.Folder;
            // Turns off TopMost so the contact window that opens is not held behind this form.
            TopMost = false;
            Microsoft.Office.Interop.Outlook.Folder AcFolder = HostFolder.Folders["Account Contacts"] as Microsoft.Office.Interop.Outlook.Folder;
            // The item is created with a custom message class in the "Account Contacts" subfolder.
            // The subfolder must exist under the host folder.
            Microsoft.Office.Interop.Outlook.ContactItem NewContactPost = AcFolder.Items.Add("IPM.Contact.Account Contact");

            // The new contact is not displayed directly. It is handed to a COM wrapper created by
            // ProgID, and the wrapper displays it.
            dynamic SalesOutlookSafeCI = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
            SalesOutlookSafeCI.Item = NewContactPost;
            SalesOutlookSafeCI.Display();

            SalesOutlookSafeCI = null;
            NewContactPost = null;
            AcFolder = null;

        }

        private void metroLink4_Click(object sender, EventArgs e)
        {
            try
            {
                string id = "";
                // Exactly one selected contact row is required. Zero or several rows show a prompt
                // instead.
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    id = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();


                    // The row's EntryID, together with the shared StoreID, locates the full
                    // Outlook contact.
                    Microsoft.Office.Interop.Outlook.ContactItem sCont = (olapp.Session).GetItemFromID(id, StoreID);

                    HostFolder = (olapp.Session).GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                    Microsoft.Office.Interop.Outlook.Folder ActFolder = HostFolder.Folders["Customer Service"] as Microsoft.Office.Interop.Outlook.Folder;

                    // A new post with a custom message class is created in the host folder's
                    // "Customer Service" subfolder.
                    Microsoft.Office.Interop.Outlook.PostItem NewActPost = ActFolder.Items.Add("IPM.Post.CustomerService");

                    // Copies account, contact, alignment, manager and team values from the contact
                    // into the post's user properties. Outlook's UserProperties.Find returns null
                    // for a missing property. On either item, that ends in a
                    // NullReferenceException, which the catch below swallows silently.
                    NewActPost.UserProperties.Find("Account Name", Type.Missing).Value = sCont.CompanyName;
                    NewActPost.UserProperties.Find("AccountID", Type.Missing).Value = sCont.UserProperties.Find("AccountID", Type.Missing).Value;

                    NewActPost.UserProperties.Find("Contact Name", Type.Missing).Value = sCont.FullName;
                    NewActPost.UserProperties.Find("ContactID", Type.Missing).Value = sCont.UserProperties.Find("ContactID", Type.Missing).Value;
                    NewActPost.UserProperties.Find("Alignment", Type.Missing).Value = sCont.UserProperties.Find("Alignment", Type.Missing).Value;
                    NewActPost.UserProperties.Find("Account Manager", Type.Missing).Value = sCont.UserProperties.Find("Account Manager", Type.Missing).Value;
                    NewActPost.UserProperties.Find("Team", Type.Missing).Value = sCont.UserProperties.Find("Team", Type.Missing).Value;

                    TopMost = false;


                    dynamic SafePostItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                    SafePostItem.Item = NewActPost;
                    SafePostItem.Display();

                    SafePostItem = null;
                    NewActPost = null;
                }
                else
                {
                    MessageBox.Show("Please Select One Contact.", "SalesOutlook", MessageBoxButtons.OK);
                }
            }
            catch (NullReferenceException)
            {
            }
        }

        private void Email_Click(object sender, EventArgs e)
        {

        }

        private void EMAILNew_Click(object sender, EventArgs e)
        {
            try
            {
                string id = "";
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    id = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    // The contact is looked up by its row EntryID and the shared StoreID, as in
                    // the customer service action.
                    Microsoft.Office.Interop.Outlook.ContactItem sCont = (olapp.Session).GetItemFromID(id, StoreID);
                    TopMost = false;
                    // The mail item is created from the default Inbox's item collection using the
                    // standard "IPM.Note" class.
                    Microsoft.Office.Interop.Outlook.Folder Folder = (olapp.Session).GetDefaultFolder(OlDefaultFolders.olFolderInbox) as Microsoft.Office.Interop.Outlook.Folder;
                    Microsoft.Office.Interop.Outlook.MailItem Email = Folder.Items.Add("IPM.Note");
                    // The contact's first e-mail address is both added as a recipient and assigned
                    // to To.
                    Email.Recipients.Add(sCont.Email1Address);
                    Email.To = sCont.Email1Address;


                    // The mail item is displayed through the same wrapper ProgID that the customer
                    // service post uses.
                    dynamic SafePostItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                    SafePostItem.Item = Email;
                    SafePostItem.Display();

                    SafePostItem = null;
                    Email = null;
                }
                else
                {
                    MessageBox.Show("Please Select One Contact.", "SalesOutlook", MessageBoxButtons.OK);
                }
            }
            catch (NullReferenceException)
            {
            }

        }

        private void EMAILCampaign_Click(object sender, EventArgs e)
        {

        }

        private void metroTextBox4_Click(object sender, EventArgs e)
        {

        }


        /*----------------------------LOAD GRAPHS-------------------------------------------------*/

        private void LoadCharts()
        {
            RegistryKey OCkey;

            // Chart queries are read from a different registry key than the profile IDs used
            // above.
            OCkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\SalesOutlook");

            // Chart1SQL and Chart2SQL are required, because a missing value throws out of this
            // method. Chart3SQL sits in its own try block so that its absence leaves the third
            // adapter unchanged.
            string Chart1SQL = OCkey.GetValue("Chart1SQL").ToString();
            string Chart2SQL = OCkey.GetValue("Chart2SQL").ToString();
            dataTable1TableAdapter.CommandText = Chart1SQL;
            dataTable1TableAdapter2.CommandText = Chart2SQL;
            try
            {
                string Chart3SQL = OCkey.GetValue("Chart3SQL").ToString();
                dataTable1TableAdapter11.CommandText = Chart3SQL;
            }
            catch
            {
                //Chart3 is Optional
            }

        }//end load charts


    }
}//end main
