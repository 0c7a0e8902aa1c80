/*
 * Two click handlers start a new SalesOutlook appointment or task and prefill it from the record
 * selected on the current tab. Each handler reads a folder ID and a store ID from the SalesOutlook
 * registry options and refreshes the shared HostFolder field. It then creates the item with a
 * custom message class. If exactly one grid row is selected, it loads that row's Outlook item by
 * EntryID and copies its account, contact, opportunity and ownership properties onto the new item.
 * The shared FirstOpen flag makes the first Display call from either handler also cycle the main
 * form's window state.
 */
using System;
using System.Data;
using System.Windows.Forms;
using MetroFramework.Forms;
using Microsoft.Office;
using Outlook = Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using MetroFramework;
using Excel = Microsoft.Office.Interop.Excel;
using System.Net.Mail;
using Microsoft.Office.Interop.Outlook;
using MetroFramework.Controls;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Creates a SalesOutlook appointment and seeds it from the selected record on the active
        /// tab. Tab indexes 1, 3, 4 and 6 read from OpportunityGrid, ContactGrid, AccountGrid and
        /// CustomerServiceGrid. Any other tab, including 2, falls to the default case, so the
        /// appointment keeps its form defaults.
        /// </summary>
        private void metroLink4_Click_2(object sender, EventArgs e)
        {
            try
            {
                RegistryKey set_key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
                string AccountProfileID = set_key.GetValue("AccountProfileFolderID").ToString();
                // Both IDs come from the same key. The store ID is reused below for every
                // GetItemFromID call, so the selected records must be found in that store.
                string myStoreID = set_key.GetValue("SalesOutlookStoreID").ToString();
                // This refreshes the shared HostFolder field on every click from the IDs stored
                // under the SalesOutlook options key. A missing key or value fails here and the new
                // item is abandoned.
                HostFolder = olapp.Session.GetFolderFromID(AccountProfileID, myStoreID) as Outlook.Folder;
                // The appointment is created in the profile's default Calendar, not in HostFolder
                // or the SalesOutlook store; only the source record is read from that store.
                Outlook.Folder myFolder = olapp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar)  as Outlook.Folder;
                // Items.Add with this message class gives a new, unsaved item. The Find calls
                // below rely on that form defining each named user property. This handler never
                // calls Save, so saving is left to the displayed window.
                Outlook.AppointmentItem appt = myFolder.Items.Add("IPM.Appointment.SalesOutlookAppt") as Outlook.AppointmentItem;
                // Stays empty unless a case matches with exactly one selected row; it is only read
                // inside the cases.
                string EntryID = "";
                switch (Tabs.SelectedIndex)
                {
                    case 1:
                        // Properties are copied only for a single selected row. With zero or
                        // several rows selected, the appointment is still displayed, just without
                        // prefilled fields.
                        if (OpportunityGrid.SelectedRows.Count == 1)
                        {
                            // The EntryID cell holds the record's Outlook entry ID. A null cell
                            // makes ToString throw, which lands in the catch.
                            EntryID = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            // Opportunities are read as PostItems. If the ID resolves to another
                            // item type, the cast gives null and the first property read throws.
                            Outlook.PostItem p = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.PostItem;
                            // Each line copies one named user property value across. An
                            // opportunity supplies all nine fields: Account Name, AccountID,
                            // Contact Name, ContactID, Opportunity Name, OppID, Account Manager,
                            // Team and Alignment.
                            appt.UserProperties.Find("Account Name").Value = p.UserProperties.Find("Account Name").Value;
                            appt.UserProperties.Find("AccountID").Value = p.UserProperties.Find("AccountID").Value;
                            appt.UserProperties.Find("Contact Name").Value = p.UserProperties.Find("Contact Name").Value;
                            appt.UserProperties.Find("ContactID").Value = p.UserProperties.Find("ContactID").Value;
                            appt.UserProperties.Find("Opportunity Name").Value = p.UserProperties.Find("Opportunity Name").Value;
                            appt.UserProperties.Find("OppID").Value = p.UserProperties.Find("OppID").Value;
                            appt.UserProperties.Find("Account Manager").Value = p.UserProperties.Find("Account Manager").Value;
                            appt.UserProperties.Find("Team").Value = p.UserProperties.Find("Team").Value;
                            appt.UserProperties.Find("Alignment").Value = p.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 3:
                        if (ContactGrid.SelectedRows.Count == 1)
                        {
                            EntryID = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            // Contacts are read as ContactItems, so the names come from built-in
                            // fields: CompanyName fills Account Name and FullName fills Contact
                            // Name. The IDs and ownership fields come from the contact's own user
                            // properties.
                            Outlook.ContactItem contact = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.ContactItem;
                            appt.UserProperties.Find("Account Name").Value = contact.CompanyName;
                            appt.UserProperties.Find("AccountID").Value = contact.UserProperties.Find("AccountID").Value;
                            appt.UserProperties.Find("Contact Name").Value = contact.FullName;
                            appt.UserProperties.Find("ContactID").Value = contact.UserProperties.Find("ContactID").Value;
                            appt.UserProperties.Find("Account Manager").Value = contact.UserProperties.Find("Account Manager").Value;
                            appt.UserProperties.Find("Team").Value = contact.UserProperties.Find("Team").Value;
                            appt.UserProperties.Find("Alignment").Value = contact.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 4:
                        if (AccountGrid.SelectedRows.Count == 1)
                        {
                            EntryID = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            // An account record supplies only the five account and ownership
                            // fields. Contact Name, ContactID, Opportunity Name and OppID keep
                            // their form defaults.
                            Outlook.PostItem p = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.PostItem;
                            appt.UserProperties.Find("Account Name").Value = p.UserProperties.Find("Account Name").Value;
                            appt.UserProperties.Find("AccountID").Value = p.UserProperties.Find("AccountID").Value;
                            appt.UserProperties.Find("Account Manager").Value = p.UserProperties.Find("Account Manager").Value;
                            appt.UserProperties.Find("Team").Value = p.UserProperties.Find("Team").Value;
                            appt.UserProperties.Find("Alignment").Value = p.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 6:
                        if (CustomerServiceGrid.SelectedRows.Count == 1)
                        {
                            EntryID = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            // A customer service record is a PostItem that carries account and
                            // contact links. The two opportunity fields are not copied, so seven
                            // of the nine fields are filled.
                            Outlook.PostItem p = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.PostItem;
                            appt.UserProperties.Find("Account Name").Value = p.UserProperties.Find("Account Name").Value;
                            appt.UserProperties.Find("Contact Name").Value = p.UserProperties.Find("Contact Name").Value;
                            appt.UserProperties.Find("ContactID").Value = p.UserProperties.Find("ContactID").Value;
                            appt.UserProperties.Find("AccountID").Value = p.UserProperties.Find("AccountID").Value;
                            appt.UserProperties.Find("Account Manager").Value = p.UserProperties.Find("Account Manager").Value;
                            appt.UserProperties.Find("Team").Value = p.UserProperties.Find("Team").Value;
                            appt.UserProperties.Find("Alignment").Value = p.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    default:
                        break;
                }

                // FirstOpen is shared with the task handler, so only the first new item from
                // either link takes this branch. The flag is cleared before Display, so even if
                // Display throws, this branch is not taken again.
                if (FirstOpen)
                {
                    FirstOpen = false;
                    // The form's current state is kept so it can be restored after the forced
                    // minimize below.
                    FormWindowState temp = this.WindowState;
                    appt.Display();
                    // After the item window opens, the form is minimized and then restored. A
                    // saved state of Maximized passes through Normal and back to Maximized; any
                    // other saved state, Minimized included, ends at Normal.
                    this.WindowState = FormWindowState.Minimized;
                    if (temp == FormWindowState.Maximized)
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
                    // Every later item is simply displayed, with no change to the form's window
                    // state.
                    appt.Display();
                }
            }
            catch (System.Exception ex)
            {
                // Any exception in this handler, such as a missing registry key or value, an
                // unresolved folder or item ID, or a user property that the item's form does not
                // define, is reported and only the new item is abandoned.
                MessageBox.Show(ex.Message, "SalesOutlook");
            }

        }
        /// <summary>
        /// Creates a SalesOutlook task in the same way as the appointment link, but in the default
        /// Tasks folder with the IPM.Task.SalesOutlookTask class. Unlike the appointment handler,
        /// it also handles tab 2 by reading the selected lead from LeadGrid.
        /// </summary>
        private void metroLink10_Click_1(object sender, EventArgs e)
        {
            try
            {
                RegistryKey set_key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
                string AccountProfileID = set_key.GetValue("AccountProfileFolderID").ToString();
                string myStoreID = set_key.GetValue("SalesOutlookStoreID").ToString();
                HostFolder = olapp.Session.GetFolderFromID(AccountProfileID, myStoreID) as Outlook.Folder; ;
                // As with the appointment, the task goes into the profile's default Tasks folder,
                // while its source record is still looked up in the SalesOutlook store.
                Outlook.Folder myFolder = olapp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderTasks) as Outlook.Folder;
                // The as-cast gives null if the message class does not produce a TaskItem; the
                // first property assignment would then throw into the catch.
                Outlook.TaskItem task = myFolder.Items.Add("IPM.Task.SalesOutlookTask") as Outlook.TaskItem;
                string EntryID = "";
                switch (Tabs.SelectedIndex)
                {
                    case 1:
                        // Tab 1 copies all nine opportunity fields, matching the appointment
                        // handler field for field.
                        if (OpportunityGrid.SelectedRows.Count == 1)
                        {
                            EntryID = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem p = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.PostItem;
                            task.UserProperties.Find("Account Name").Value = p.UserProperties.Find("Account Name").Value;
                            task.UserProperties.Find("AccountID").Value = p.UserProperties.Find("AccountID").Value;
                            task.UserProperties.Find("Contact Name").Value = p.UserProperties.Find("Contact Name").Value;
                            task.UserProperties.Find("ContactID").Value = p.UserProperties.Find("ContactID").Value;
                            task.UserProperties.Find("Opportunity Name").Value = p.UserProperties.Find("Opportunity Name").Value;
                            task.UserProperties.Find("OppID").Value = p.UserProperties.Find("OppID").Value;
                            task.UserProperties.Find("Account Manager").Value = p.UserProperties.Find("Account Manager").Value;
                            task.UserProperties.Find("Team").Value = p.UserProperties.Find("Team").Value;
                            task.UserProperties.Find("Alignment").Value = p.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 2:
                        // Lead handling exists only in this handler. Its field mapping is
                        // identical to the contact tab's below.
                        if (LeadGrid.SelectedRows.Count == 1)
                        {
                            // A lead is resolved as a ContactItem, so the cast yields null for any
                            // other item type, and the next line then throws and the new task is
                            // abandoned.
                            EntryID = LeadGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.ContactItem contact = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.ContactItem;
                            task.UserProperties.Find("Account Name").Value = contact.CompanyName;
                            task.UserProperties.Find("AccountID").Value = contact.UserProperties.Find("AccountID").Value;
                            task.UserProperties.Find("Contact Name").Value = contact.FullName;
                            task.UserProperties.Find("ContactID").Value = contact.UserProperties.Find("ContactID").Value;
                            task.UserProperties.Find("Account Manager").Value = contact.UserProperties.Find("Account Manager").Value;
                            task.UserProperties.Find("Team").Value = contact.UserProperties.Find("Team").Value;
                            task.UserProperties.Find("Alignment").Value = contact.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 3:
                        // The contact and lead tabs differ only in which grid they read. Both map
                        // CompanyName and FullName into Account Name and Contact Name.
                        if (ContactGrid.SelectedRows.Count == 1)
                        {
                            EntryID = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.ContactItem contact = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.ContactItem;
                            task.UserProperties.Find("Account Name").Value = contact.CompanyName;
                            task.UserProperties.Find("AccountID").Value = contact.UserProperties.Find("AccountID").Value;
                            task.UserProperties.Find("Contact Name").Value = contact.FullName;
                            task.UserProperties.Find("ContactID").Value = contact.UserProperties.Find("ContactID").Value;
                            task.UserProperties.Find("Account Manager").Value = contact.UserProperties.Find("Account Manager").Value;
                            task.UserProperties.Find("Team").Value = contact.UserProperties.Find("Team").Value;
                            task.UserProperties.Find("Alignment").Value = contact.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 4:
                        // Accounts supply five fields; the contact and opportunity fields keep
                        // their form defaults.
                        if (AccountGrid.SelectedRows.Count == 1)
                        {
                            EntryID = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem p = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.PostItem;
                            task.UserProperties.Find("Account Name").Value = p.UserProperties.Find("Account Name").Value;
                            task.UserProperties.Find("AccountID").Value = p.UserProperties.Find("AccountID").Value;
                            task.UserProperties.Find("Account Manager").Value = p.UserProperties.Find("Account Manager").Value;
                            task.UserProperties.Find("Team").Value = p.UserProperties.Find("Team").Value;
                            task.UserProperties.Find("Alignment").Value = p.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    case 6:
                        // Customer service records supply seven fields, everything except
                        // Opportunity Name and OppID.
                        if (CustomerServiceGrid.SelectedRows.Count == 1)
                        {
                            EntryID = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            Outlook.PostItem p = olapp.Session.GetItemFromID(EntryID, myStoreID) as Outlook.PostItem;
                            task.UserProperties.Find("Account Name").Value = p.UserProperties.Find("Account Name").Value;
                            task.UserProperties.Find("Contact Name").Value = p.UserProperties.Find("Contact Name").Value;
                            task.UserProperties.Find("ContactID").Value = p.UserProperties.Find("ContactID").Value;
                            task.UserProperties.Find("AccountID").Value = p.UserProperties.Find("AccountID").Value;
                            task.UserProperties.Find("Account Manager").Value = p.UserProperties.Find("Account Manager").Value;
                            task.UserProperties.Find("Team").Value = p.UserProperties.Find("Team").Value;
                            task.UserProperties.Find("Alignment").Value = p.UserProperties.Find("Alignment").Value;
                        }
                        break;
                    default:
                        break;
                }
                // This is the same one-time window handling as in the appointment handler, using
                // the same FirstOpen flag, so whichever link is clicked first performs it.
                if (FirstOpen)
                {
                    FirstOpen = false;
                    // Saved before Display so the form can return to Maximized or Normal after the
                    // minimize.
                    FormWindowState temp = this.WindowState;
                    task.Display();
                    this.WindowState = FormWindowState.Minimized;
                    if (temp == FormWindowState.Maximized)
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
                    // Every later task is simply displayed, leaving the form's window state
                    // unchanged.
                    task.Display();
                }
            }
            catch (System.Exception ex)
            {
                // Any failure here, including a property missing from the custom task form, is
                // reported and only the new task is abandoned.
                MessageBox.Show(ex.Message, "SalesOutlook");
            }
        }
    }
}
