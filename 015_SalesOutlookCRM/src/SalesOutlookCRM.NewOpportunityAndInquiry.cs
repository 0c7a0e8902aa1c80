/*
 * Creates and opens Outlook items for a sales CRM form. Two click handlers read a folder ID and a
 * store ID from the current user's registry and resolve the shared HostFolder from them. Each then
 * adds a post item with a custom message class to a named subfolder, copies linking fields from
 * the one selected row of the active tab, and displays the item. A FirstOpen flag makes the first
 * display minimize the form and then restore it. A calendar grid handler probes the shared Outlook
 * connection, rebuilds olapp and HostFolder if the probe fails, and opens the selected appointment
 * through a COM object created by its ProgID.
 */
using System;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using MetroFramework.Forms;
namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Function for creating new activity depending on selected
        /// record in each Tabs.
        /// </summary>
        private void metroLink11_Click_1(object sender, EventArgs e)
        {
            // Everything below runs inside this try. A missing registry key, a missing folder or a
            // missing user property therefore lands in the bare catch, which closes the form.
            try
            {
                //Check registry for Sales Outlook Folder and Store ID
                RegistryKey rk = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
                // GetValue returns null when the named value is absent, so ToString throws here
                // and the form closes before any item is created.
                string folderID = rk.GetValue("AccountProfileFolderID").ToString();
                string storeID = rk.GetValue("SalesOutlookStoreID").ToString();
                // HostFolder is a shared field and is reassigned on every click. Other handlers
                // that use it, such as the calendar probe below, see the folder resolved here.
                HostFolder = olapp.Session.GetFolderFromID(folderID, storeID) as Outlook.Folder;

                //Creates the new opportunity post item in the Opportunities folder
                Outlook.Folder OfolNewActivities = HostFolder.Folders["Opportunities"] as Outlook.Folder;
                // The "as" cast yields null if the added item is not a PostItem. The first
                // property write would then throw into the catch.
                Outlook.PostItem newActivity = OfolNewActivities.Items.Add("IPM.Post.Opportunity") as Outlook.PostItem;
                // srid stays empty when no case below applies. In that case the new item is
                // displayed with no fields copied.
                string srid = "";

                //Copies the values of the selected record
                switch (Tabs.SelectedIndex)
                {
                    // Fields are copied only when exactly one row is selected. With zero or
                    // several rows selected, the new item still opens, but with all fields blank.
                    case 1:
                        if (OpportunityGrid.SelectedRows.Count == 1)
                        {
                            // The EntryID cell holds the Outlook entry ID of the record, looked up
                            // in the store named in the registry.
                            srid = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem xItemnew = olapp.Session.GetItemFromID(srid, storeID) as Outlook.PostItem;
                            // UserProperties.Find returns null when a property is not defined on
                            // an item. If either item lacks the name, this line throws and the
                            // catch closes the form.
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItemnew.UserProperties.Find("Account Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItemnew.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Contact Name", Type.Missing).Value = xItemnew.UserProperties.Find("Contact Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("ContactID", Type.Missing).Value = xItemnew.UserProperties.Find("ContactID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItemnew.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItemnew.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItemnew.UserProperties.Find("Alignment", Type.Missing).Value;

                        };
                        break;
                    // The source here is a ContactItem. Account Name comes from its built-in
                    // CompanyName and Contact Name from FullName, while the ID, manager, team and
                    // alignment fields still come from user properties.
                    case 3:
                        if (ContactGrid.SelectedRows.Count == 1)
                        {
                            srid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.ContactItem xItem = olapp.Session.GetItemFromID(srid, storeID) as Outlook.ContactItem;
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItem.CompanyName;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItem.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Contact Name", Type.Missing).Value = xItem.FullName;
                            newActivity.UserProperties.Find("ContactID", Type.Missing).Value = xItem.UserProperties.Find("ContactID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItem.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItem.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItem.UserProperties.Find("Alignment", Type.Missing).Value;
                        }
                        break;
                    // An account record carries no contact, so Contact Name and ContactID are left
                    // unset on the new item and only five fields are copied.
                    case 4:
                        if (AccountGrid.SelectedRows.Count == 1)
                        {
                            srid = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem xItem = olapp.Session.GetItemFromID(srid, storeID) as Outlook.PostItem;
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItem.UserProperties.Find("Account Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItem.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItem.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItem.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItem.UserProperties.Find("Alignment", Type.Missing).Value;
                        }
                        break;
                    // This case copies all seven fields in a different order from the opportunity
                    // case. Each field is written on its own, so the order has no effect.
                    case 6:
                        if (CustomerServiceGrid.SelectedRows.Count == 1)
                        {
                            srid = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem xItem = olapp.Session.GetItemFromID(srid, storeID) as Outlook.PostItem;
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItem.UserProperties.Find("Account Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("Contact Name", Type.Missing).Value = xItem.UserProperties.Find("Contact Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("ContactID", Type.Missing).Value = xItem.UserProperties.Find("ContactID", Type.Missing).Value;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItem.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItem.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItem.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItem.UserProperties.Find("Alignment", Type.Missing).Value;
                        }
                        break;
                    // Any other tab opens the new item with no fields copied.
                    default:
                        break;
                }
                // Only the first display of the session gets this step. The form's state is saved,
                // the form is minimized after Display, and then it is restored. For example,
                // Maximized goes to Minimized, then Normal, then Maximized. Any other saved state,
                // Minimized included, comes back as Normal.
                if (FirstOpen)
                {
                    FirstOpen = false;
                    FormWindowState wst = this.WindowState;
                    // Type.Missing leaves Display's optional modal argument at its default. The
                    // minimize happens only after Display returns.
                    newActivity.Display(Type.Missing); this.WindowState = FormWindowState.Minimized;
                    if(wst== FormWindowState.Maximized)
                    {
                        this.WindowState = FormWindowState.Normal;
                        this.WindowState = FormWindowState.Maximized;
                    }
                    else
                    {
                        this.WindowState = FormWindowState.Normal;
                    }
                }
                else {
                    // Every later click just displays the item and leaves the form's window state
                    // alone.
                    newActivity.Display(Type.Missing);
                }
                
            }

            catch
            {
               
                // The form closes on any failure, with no message shown, so a missing registry
                // entry closes the form on the first click.
                this.Close();
                
            }

        }


        /// <summary>
        /// Creates a Customer Service post item the same way the opportunity handler does. It reads
        /// the same registry values, resets HostFolder, follows the same tab-by-tab copy rules and
        /// uses the same first-open restore. Only the target subfolder and message class differ.
        /// </summary>
        private void metroLink5_Click_2(object sender, EventArgs e)
        {
            // As in the opportunity handler, any exception in this block closes the form.
            try
            {
                //Check registry for Sales Outlook Folder and Store ID
                RegistryKey rk = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
                string folderID = rk.GetValue("AccountProfileFolderID").ToString();
                string storeID = rk.GetValue("SalesOutlookStoreID").ToString();
                HostFolder = olapp.Session.GetFolderFromID(folderID, storeID) as Outlook.Folder;


                
                // The subfolder is looked up by its display name. If no folder has that name, the
                // indexer throws and the catch closes the form.
                Outlook.Folder OfolNewActivities = HostFolder.Folders["Customer Service"] as Outlook.Folder;
                Outlook.PostItem newActivity = OfolNewActivities.Items.Add("IPM.Post.CustomerService") as Outlook.PostItem;
                string srid = "";
                // The tab mapping matches the opportunity handler: 1 opportunities, 3 contacts, 4
                // accounts and 6 customer service. A selection only counts when exactly one row is
                // chosen.
                switch (Tabs.SelectedIndex)
                {
                    case 1:
                        if (OpportunityGrid.SelectedRows.Count == 1)
                        {
                            srid = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem xItemnew = olapp.Session.GetItemFromID(srid, storeID) as Outlook.PostItem;
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItemnew.UserProperties.Find("Account Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItemnew.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Contact Name", Type.Missing).Value = xItemnew.UserProperties.Find("Contact Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("ContactID", Type.Missing).Value = xItemnew.UserProperties.Find("ContactID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItemnew.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItemnew.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItemnew.UserProperties.Find("Alignment", Type.Missing).Value;

                        };
                        break;
                    case 3:
                        if (ContactGrid.SelectedRows.Count == 1)
                        {
                            srid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.ContactItem xItem = olapp.Session.GetItemFromID(srid, storeID) as Outlook.ContactItem;
                            // As above, the contact's built-in company and full-name fields stand
                            // in for the Account Name and Contact Name user properties.
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItem.CompanyName;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItem.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Contact Name", Type.Missing).Value = xItem.FullName;
                            newActivity.UserProperties.Find("ContactID", Type.Missing).Value = xItem.UserProperties.Find("ContactID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItem.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItem.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItem.UserProperties.Find("Alignment", Type.Missing).Value;
                        }
                        break;
                    // Account records leave Contact Name and ContactID unset on the new item.
                    case 4:
                        if (AccountGrid.SelectedRows.Count == 1)
                        {
                            srid = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem xItem = olapp.Session.GetItemFromID(srid, storeID) as Outlook.PostItem;
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItem.UserProperties.Find("Account Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItem.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItem.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItem.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItem.UserProperties.Find("Alignment", Type.Missing).Value;
                        }
                        break;
                    case 6:
                        if (CustomerServiceGrid.SelectedRows.Count == 1)
                        {
                            srid = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem xItem = olapp.Session.GetItemFromID(srid, storeID) as Outlook.PostItem;
                            newActivity.UserProperties.Find("Account Name", Type.Missing).Value = xItem.UserProperties.Find("Account Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("Contact Name", Type.Missing).Value = xItem.UserProperties.Find("Contact Name", Type.Missing).Value;
                            newActivity.UserProperties.Find("ContactID", Type.Missing).Value = xItem.UserProperties.Find("ContactID", Type.Missing).Value;
                            newActivity.UserProperties.Find("AccountID", Type.Missing).Value = xItem.UserProperties.Find("AccountID", Type.Missing).Value;
                            newActivity.UserProperties.Find("Account Manager", Type.Missing).Value = xItem.UserProperties.Find("Account Manager", Type.Missing).Value;
                            newActivity.UserProperties.Find("Team", Type.Missing).Value = xItem.UserProperties.Find("Team", Type.Missing).Value;
                            newActivity.UserProperties.Find("Alignment", Type.Missing).Value = xItem.UserProperties.Find("Alignment", Type.Missing).Value;
                        }
                        break;
                    // Other tabs produce a blank Customer Service item.
                    default:
                        break;
                }
                // FirstOpen is shared with the opportunity handler, so only the first display from
                // either handler minimizes and restores the form.
                if (FirstOpen)
                {
                    FirstOpen = false;
                    FormWindowState wst = this.WindowState;
                    newActivity.Display(Type.Missing); this.WindowState = FormWindowState.Minimized;
                    if (wst == FormWindowState.Maximized)
                    {
                        this.WindowState = FormWindowState.Normal;
                        this.WindowState = FormWindowState.Maximized;
                    }
                    else
                    {
                        this.WindowState = FormWindowState.Normal;
                    }
                }
                else
                {

                    newActivity.Display(Type.Missing);
                }

            }

            catch
            {
                // As above, any failure closes the form without a message.
                this.Close();
            }
        }

        /// <summary>
        /// Opens the appointment behind the clicked calendar row after first making sure the
        /// Outlook connection still answers.
        /// </summary>
        private void CalendarGrid_CellContentClick_2(object sender, DataGridViewCellEventArgs e)
        {
            // Reading the item count of HostFolder's parent serves only as a probe. Any exception,
            // including a null HostFolder, counts as a lost connection.
            try
            {
                int itemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                // Replaces the shared olapp, so every handler uses this new Application from now
                // on.
                olapp = new Microsoft.Office.Interop.Outlook.Application();
                // The folder is resolved again from the FolderID and StoreID fields, not from the
                // registry values the create handlers read.
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            // A RowIndex of -1 means the header row was clicked, and nothing is opened.
            if (e.RowIndex > -1)
            {
                try
                {

                    // TopMost is cleared before the appointment window appears, so the form no
                    // longer stays above other windows.
                    TopMost = false;
                    string srid = "";
                    if (CalendarGrid.SelectedRows.Count == 1)
                    {
                        // The ApptEntryID cell holds the appointment's entry ID. Unlike the create
                        // handlers, no store ID is passed in the lookup.
                        srid = CalendarGrid.SelectedRows[0].Cells["ApptEntryID"].Value.ToString();
                        Outlook.AppointmentItem Appt = olapp.Session.GetItemFromID(srid, Type.Missing) as Outlook.AppointmentItem;
                        // The wrapper is created by ProgID and bound late through dynamic. Its
                        // Item must be assigned before Display is called on it.
                        dynamic safeAppointmentItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeAppointmentItem");
                        safeAppointmentItem.Item = Appt;
                        safeAppointmentItem.Display();
                        // Setting the local references to null ends this method's use of the
                        // wrapper and the appointment.
                        safeAppointmentItem = null;
                        Appt = null;
                    }
                }
                catch (NullReferenceException)
                {
                    this.Close();
                }

            }

        }

    }
}
