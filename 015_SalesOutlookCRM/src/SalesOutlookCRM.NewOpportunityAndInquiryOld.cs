/*
 * Creates new Opportunity and Customer Service posts in the SalesOutlook Outlook store and opens
 * existing Customer Service posts from their grid. Both create handlers read a folder ID and store
 * ID from the current user's registry and find the named subfolder under that folder. They add an
 * item with a custom message class and, when exactly one grid row is selected on a supported tab,
 * copy that record's account, contact and ownership fields into it. The item is then shown through
 * a COM object created by ProgID. The handlers share the form's olapp session, Tabs, the grids,
 * the HostFolder, StoreID and masterKey fields, and setting TopMost to false before showing any
 * item.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Data.OleDb;
using Microsoft.Win32;
using System.Reflection;
using MetroFramework;
using MetroFramework.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.Net.NetworkInformation;
using MetroFramework.Controls;
using Microsoft.Office.Interop.Excel;
using Microsoft.Office.Interop.Outlook;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Creates an Opportunity post, pre-filled from the single selected row of the active tab,
        /// and opens it for editing. The item is added to the folder before it is shown, so any
        /// exception after the Add call leaves a blank item behind.
        /// </summary>
        private void metroLink11_Click(object sender, EventArgs e)
        {
            string HostFolderID;
            string StoreID;
            // OpenSubKey returns null when the key is absent, and GetValue returns null when a
            // value is missing, so this handler needs the key and both values to exist or ToString
            // throws.
            RegistryKey optionsKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
            HostFolderID = optionsKey.GetValue("AccountProfileFolderID").ToString();
            StoreID = optionsKey.GetValue("SalesOutlookStoreID").ToString();
            // Assigns the form-level HostFolder field rather than a local, so other code that
            // reads HostFolder sees the folder resolved here.
            HostFolder = (Folder)olapp.Session.GetFolderFromID(HostFolderID, StoreID);
            Folder myNewSubfolder = (Folder)HostFolder.Folders["Opportunities"];
            // Items.Add with a message class creates the item using that custom form. The
            // UserProperties that Find looks up below come from that form. Find yields null for a
            // name the form lacks, and setting Value on it then throws.
            PostItem newItem = myNewSubfolder.Items.Add("IPM.Post.Opportunity");
            string itemid = "";
            // Each case sends a different set of fields. Any tab index other than 1, 3, 4 or 6
            // leaves the new item unfilled.
            switch (Tabs.SelectedIndex)
            {
                // With zero or several rows selected, the guard fails and the item opens blank
                // rather than taking values from one of several records.
                case 1:
                    // 1 = Opportunities
                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {
                        // The hidden EntryID column holds the Outlook entry ID. Together with
                        // StoreID, it lets GetItemFromID open the source item. The source is
                        // assigned to PostItem, so the row must refer to a post item.
                        itemid = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        // Each field is copied by name from source to target. Both items need a
                        // property with that name, or Find returns null for it.
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }
                    break;
                case 3:
                    // 3 = Contacts
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        itemid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        ContactItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        // Contacts differ from the post-based tabs: Account Name and Contact Name
                        // come from the built-in CompanyName and FullName. Example: selecting one
                        // contact on tab 3 gives the opportunity Account Name = that contact's
                        // company and Contact Name = its full name. AccountID, ContactID, Account
                        // Manager, Team and Alignment come from its user properties.
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.CompanyName;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value = item.FullName;
                        newItem.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;
                        
                    }

                    break;

                // An account record has no contact, so Contact Name and ContactID stay empty on
                // the new item.
                case 4:
                    // 4 = Accounts
                    if (AccountGrid.SelectedRows.Count == 1)
                    {
                        itemid = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }
                    break;
            
                // This case reads CustomerServiceGrid. It copies the same seven fields as the
                // opportunity case, in a different order.
                case 6:
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        itemid = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }
                    break;
            }

            // if this is not put in the Drafts will not display metroGrid
            TopMost = false;
            // CreateObject throws if no class is registered under this ProgID. The new post is shown through this wrapper rather than through its own
            // Display method.
            Object safeObject = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
            dynamic safeItem = safeObject;
            // The dynamic call binds at run time. The wrapper must expose a settable Item and a
            // Display method, or these lines throw.
            safeItem.Item = newItem;
            safeItem.Display();
            // clean up
            safeObject = null;
            // These assignments only drop the local references. Nothing here closes or explicitly
            // releases the Outlook objects.
            newItem = null;
            myNewSubfolder = null;


        }
        /// <summary>
        /// Same flow as the opportunity handler, but adds an IPM.Post.CustomerService item to the
        /// Customer Service subfolder. It copies the same fields per tab and opens the item through
        /// the same SafeContactItem wrapper.
        /// </summary>
        private void metroLink5_Click_1(object sender, EventArgs e)
        {
            string HostFolderID;
            string StoreID;
            RegistryKey optionsKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
            HostFolderID = optionsKey.GetValue("AccountProfileFolderID").ToString();
            StoreID = optionsKey.GetValue("SalesOutlookStoreID").ToString();
            // The parent folder is kept in a local here, so unlike the opportunity handler, this
            // one leaves the HostFolder field untouched.
            Folder myFolder = (Folder)olapp.Session.GetFolderFromID(HostFolderID, StoreID);
            Folder myNewSubfolder = (Folder)myFolder.Folders["Customer Service"];
            // The subfolder is looked up by name through the Folders indexer. A store without a
            // "Customer Service" folder under the host folder fails here, before any item exists.
            PostItem newItem = myNewSubfolder.Items.Add("IPM.Post.CustomerService");
            string itemid = "";
            // Tab indexes match the opportunity handler: 1, 3, 4 and 6 pre-fill the item, and any
            // other tab leaves it empty.
            switch (Tabs.SelectedIndex)
            {
                case 1:
                    // 1 = Opportunities
                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {
                        itemid = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }
                    break;
                case 3:
                    // 3 = Contacts
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        itemid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        ContactItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        // For a contact source, the names come from the contact's CompanyName and
                        // FullName, not from user properties.
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.CompanyName;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value = item.FullName;
                        newItem.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }

                    break;

                case 4:
                    // 4 = Accounts
                    if (AccountGrid.SelectedRows.Count == 1)
                    {
                        // Only account-level fields are copied, so the contact fields start empty.
                        itemid = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }
                    break;

                case 6:
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        // Picking a customer service row creates a new Customer Service post that
                        // copies the selected case's account and contact fields.
                        itemid = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        newItem.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Contact Name", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("ContactID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value = item.UserProperties.Find("AccountID", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Account Manager", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Team", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Team", System.Reflection.Missing.Value).Value;
                        newItem.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value = item.UserProperties.Find("Alignment", System.Reflection.Missing.Value).Value;

                    }
                    break;
            }

            // if this is not put in the Drafts will not display metroGrid
            TopMost = false;
            // The ProgID must be registered, or CreateObject throws after the new item has
            // already been added.
            Object safeObject = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
            dynamic safeItem = safeObject;
            // The post item is handed to the wrapper, whose Display opens it. The item is never
            // displayed directly.
            safeItem.Item = newItem;
            safeItem.Display();
            // clean up
            safeObject = null;
            newItem = null;
            myNewSubfolder = null;


        }

        /// <summary>
        /// Opens the selected Customer Service post when a cell's content is clicked.
        /// </summary>
        private void CustomerServiceGrid_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // RowIndex is -1 for the column header row, so header clicks do nothing.
            if (e.RowIndex > -1)
            {
                try
                {
                    TopMost = false;
                    // Writes the form-level StoreID field from masterKey. Convert.ToString turns a
                    // missing value into an empty string instead of throwing.
                    StoreID = Convert.ToString(masterKey.GetValue("SalesOutlookStoreID"));
                    string itemid = "";
                    // The item opened is the one in the single selected row, not necessarily the
                    // row at e.RowIndex. With no row or several rows selected, the click does
                    // nothing.
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        // If the EntryID cell has no value, ToString throws a
                        // NullReferenceException. The catch below swallows it, so the click ends
                        // silently. Other exception types still propagate to the caller.
                        itemid = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem item = olapp.Session.GetItemFromID(itemid, StoreID);
                        // Existing posts are opened through the SafePostItem ProgID. The two
                        // create handlers use SafeContactItem instead.
                        Object safeObject = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                        dynamic safeItem = safeObject;
                        safeItem.Item = item;
                        safeItem.Display();
                        // clean up
                        safeObject = null;
                        // This only drops the local references to the wrapper and the item. Both
                        // stay open in Outlook.
                        item = null;

                    }
                }
                catch (NullReferenceException)
                {
                }

            }

        }

    }
}
