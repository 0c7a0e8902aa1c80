/*
 * Two click handlers open a new Outlook appointment or task built on custom SalesOutlook forms,
 * prefilled from whichever CRM record is selected on the current tab. Each handler reads the
 * SalesOutlook store and folder IDs from the current user's registry and points the shared
 * HostFolder field at that folder. It then adds a new item to the default Calendar or Tasks
 * folder. Tabs.SelectedIndex picks a grid, and the EntryID of that grid's single selected row
 * finds the source item in the SalesOutlook store. Named user properties are copied from that item
 * onto the new one. The form then drops TopMost and shows the item through a late-bound COM
 * wrapper; neither handler saves it.
 */
using MetroFramework.Forms;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using System;
using System.Data;
using System.Windows.Forms;
using MetroFramework.Components;
using System.Security.Permissions;
using Outlook = Microsoft.Office.Interop.Outlook;


namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        #region metroLink4_Click_1
        //********************************************
        // Purpose: Create Appt
        //********************************************
        private void metroLink4_Click_1(object sender, EventArgs e)
        {
            // Builds and shows a new appointment. Tabs 1, 3, 4 and 6 prefill it. On any other tab,
            // or when the chosen grid does not have exactly one selected row, the appointment
            // opens with its custom fields unset.
            Microsoft.Win32.RegistryKey key;
            string profileFolderId;
            string StoreId;

            // OpenSubKey returns null when the key is absent, and GetValue returns null for a
            // missing name, so the chained ToString calls throw unless both values have been
            // written under this key.
            key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            profileFolderId = key.GetValue("AccountProfileFolderID").ToString();
            StoreId = key.GetValue("SalesOutlookStoreID").ToString();
            // StoreId serves twice: it finds the host folder here and resolves the selected row's
            // EntryID below, so the grids are expected to list items from this same store.
            HostFolder = olapp.Session.GetFolderFromID(profileFolderId, StoreId) as Microsoft.Office.Interop.Outlook.Folder;
            Outlook.Folder calendarFolder = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar) as Outlook.Folder;
            // Passing the message class creates an item from the custom appointment form, which is
            // what defines the named UserProperties filled in below. The item lives in the default
            // Calendar, not in the SalesOutlook store.
            Outlook.AppointmentItem appointment = calendarFolder.Items.Add("IPM.Appointment.SalesOutlookAppt");
            string entryId = "";

            // Tab index picks the source grid: 1 opportunities, 3 contacts, 4 accounts, 6 customer
            // service inquiries.
            switch (Tabs.SelectedIndex)
            {
                case 1:
                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {
                        // The row's EntryID cell must hold a value; a null Value makes ToString
                        // throw.
                        entryId = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        // The item behind the row must be a post item for this conversion to
                        // succeed.
                        Outlook.PostItem opportunity = olapp.Session.GetItemFromID(entryId, StoreId);

                        // UserProperties.Find returns null for a name the item does not define, so
                        // every name used here must exist on both the source item and the custom
                        // form, or the Value access throws. An opportunity supplies all nine
                        // fields, including the opportunity name and OppID.
                        appointment.UserProperties.Find("Account Name").Value = opportunity.UserProperties.Find("Account Name").Value;
                        appointment.UserProperties.Find("AccountID").Value = opportunity.UserProperties.Find("AccountID").Value;
                        appointment.UserProperties.Find("Contact Name").Value = opportunity.UserProperties.Find("Contact Name").Value;
                        appointment.UserProperties.Find("ContactID").Value = opportunity.UserProperties.Find("ContactID").Value;
                        appointment.UserProperties.Find("Opportunity Name").Value = opportunity.UserProperties.Find("Opportunity Name").Value;
                        appointment.UserProperties.Find("OppID").Value = opportunity.UserProperties.Find("OppID").Value;
                        appointment.UserProperties.Find("Account Manager").Value = opportunity.UserProperties.Find("Account Manager").Value;
                        appointment.UserProperties.Find("Team").Value = opportunity.UserProperties.Find("Team").Value;
                        appointment.UserProperties.Find("Alignment").Value = opportunity.UserProperties.Find("Alignment").Value;

                    }
                    break;

                case 3:
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        entryId = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Outlook.ContactItem contact = olapp.Session.GetItemFromID(entryId, StoreId);

                        // Contacts carry account and contact names in the built-in CompanyName and
                        // FullName fields, while the IDs and ownership fields come from user
                        // properties.
                        appointment.UserProperties.Find("Account Name").Value = contact.CompanyName;
                        appointment.UserProperties.Find("AccountID").Value = contact.UserProperties.Find("AccountID").Value;
                        appointment.UserProperties.Find("Contact Name").Value = contact.FullName;
                        appointment.UserProperties.Find("ContactID").Value = contact.UserProperties.Find("ContactID").Value;
                        appointment.UserProperties.Find("Account Manager").Value = contact.UserProperties.Find("Account Manager").Value;
                        appointment.UserProperties.Find("Team").Value = contact.UserProperties.Find("Team").Value;
                        appointment.UserProperties.Find("Alignment").Value = contact.UserProperties.Find("Alignment").Value;

                    }
                    break;

                case 4:
                    if (AccountGrid.SelectedRows.Count == 1)
                    {
                        entryId = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Outlook.PostItem account = olapp.Session.GetItemFromID(entryId, StoreId);

                        // An account supplies only five fields; the contact and opportunity fields
                        // stay empty on the appointment.
                        appointment.UserProperties.Find("Account Name").Value = account.UserProperties.Find("Account Name").Value;
                        appointment.UserProperties.Find("AccountID").Value = account.UserProperties.Find("AccountID").Value;
                        appointment.UserProperties.Find("Account Manager").Value = account.UserProperties.Find("Account Manager").Value;
                        appointment.UserProperties.Find("Team").Value = account.UserProperties.Find("Team").Value;
                        appointment.UserProperties.Find("Alignment").Value = account.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 6:
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        entryId = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                        Outlook.PostItem inquiry = olapp.Session.GetItemFromID(entryId, StoreId);

                        // An inquiry supplies account and contact data but nothing about an
                        // opportunity.
                        appointment.UserProperties.Find("Account Name").Value = inquiry.UserProperties.Find("Account Name").Value;
                        appointment.UserProperties.Find("Contact Name").Value = inquiry.UserProperties.Find("Contact Name").Value;
                        appointment.UserProperties.Find("ContactID").Value = inquiry.UserProperties.Find("ContactID").Value;
                        appointment.UserProperties.Find("AccountID").Value = inquiry.UserProperties.Find("AccountID").Value;
                        appointment.UserProperties.Find("Account Manager").Value = inquiry.UserProperties.Find("Account Manager").Value;
                        appointment.UserProperties.Find("Team").Value = inquiry.UserProperties.Find("Team").Value;
                        appointment.UserProperties.Find("Alignment").Value = inquiry.UserProperties.Find("Alignment").Value;
                    }
                    break;

                // Tab 0, tab 2, tab 5 and any other index fall through, leaving the appointment
                // unfilled.
                default:
                    break;
            }
            // A topmost form would stay above the item window that opens next, so TopMost is
            // cleared first.
            this.TopMost = false;
            // CreateObject throws when no class is registered under this ProgID. The item is shown through this late-bound COM object rather than by
            // calling Display on it directly.
            dynamic safeItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");

            // The wrapper needs its Item set before Display is called.
            safeItem.Item = appointment;
            safeItem.Display();

            // Clearing these locals only drops managed references; the underlying COM objects are
            // released when their runtime wrappers are collected.
            safeItem = null;
            appointment = null;
            calendarFolder = null;
        }
        #endregion

        #region metroLink10_Click
        //********************************************
        // Purpose: Create Task
        //********************************************
        private void metroLink10_Click(object sender, EventArgs e)
        {
            // Builds and shows a new task using the same steps as the appointment handler. This
            // handler also handles tab 2, filling the task from the selected lead. With no single
            // selected row, or on an unhandled tab, the task opens with its custom fields unset.
            Microsoft.Win32.RegistryKey key;
            string profileFolderId;
            string StoreId;

            // A missing key or value makes these chained calls throw before any task is created.
            key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            profileFolderId = key.GetValue("AccountProfileFolderID").ToString();
            StoreId = key.GetValue("SalesOutlookStoreID").ToString();
            HostFolder = olapp.Session.GetFolderFromID(profileFolderId, StoreId) as Microsoft.Office.Interop.Outlook.Folder;

            // The task is created in the default Tasks folder, not in the SalesOutlook store.
            Outlook.Folder tasksFolder = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks) as Outlook.Folder;
            // The message class selects the custom task form whose user properties are set below.
            Outlook.TaskItem task = tasksFolder.Items.Add("IPM.Task.SalesOutlookTask");
            string entryId = "";
            // Tab index picks the source grid: 1 opportunities, 2 leads, 3 contacts, 4 accounts, 6
            // customer service inquiries.
            switch (Tabs.SelectedIndex)
            {
                
                case 1:
                    // Exactly one selected row is required; zero or several rows leave the task
                    // unfilled.
                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {
                        entryId = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Outlook.PostItem opportunity = olapp.Session.GetItemFromID(entryId, StoreId);

                        task.UserProperties.Find("Account Name").Value = opportunity.UserProperties.Find("Account Name").Value;
                        task.UserProperties.Find("AccountID").Value = opportunity.UserProperties.Find("AccountID").Value;
                        task.UserProperties.Find("Contact Name").Value = opportunity.UserProperties.Find("Contact Name").Value;
                        task.UserProperties.Find("ContactID").Value = opportunity.UserProperties.Find("ContactID").Value;
                        task.UserProperties.Find("Opportunity Name").Value = opportunity.UserProperties.Find("Opportunity Name").Value;
                        task.UserProperties.Find("OppID").Value = opportunity.UserProperties.Find("OppID").Value;
                        task.UserProperties.Find("Account Manager").Value = opportunity.UserProperties.Find("Account Manager").Value;
                        task.UserProperties.Find("Team").Value = opportunity.UserProperties.Find("Team").Value;
                        task.UserProperties.Find("Alignment").Value = opportunity.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 2:
                    if (LeadGrid.SelectedRows.Count == 1)
                    {
                        entryId = LeadGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        // Leads are resolved as contact items, so this conversion succeeds only
                        // when the row points at a contact item.
                        Outlook.ContactItem lead = olapp.Session.GetItemFromID(entryId, StoreId);

                        // As with contacts, a lead's account and contact names come from
                        // CompanyName and FullName rather than from user properties.
                        task.UserProperties.Find("Account Name").Value = lead.CompanyName;
                        task.UserProperties.Find("AccountID").Value = lead.UserProperties.Find("AccountID").Value;
                        task.UserProperties.Find("Contact Name").Value = lead.FullName;
                        task.UserProperties.Find("ContactID").Value = lead.UserProperties.Find("ContactID").Value;
                        task.UserProperties.Find("Account Manager").Value = lead.UserProperties.Find("Account Manager").Value;
                        task.UserProperties.Find("Team").Value = lead.UserProperties.Find("Team").Value;
                        task.UserProperties.Find("Alignment").Value = lead.UserProperties.Find("Alignment").Value;
                    }

                    break;
                
                case 3:
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        entryId = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Outlook.ContactItem contact = olapp.Session.GetItemFromID(entryId, StoreId);

                        // Every property name used here must be defined on both the contact and
                        // the task form, because Find returns null otherwise and the Value access
                        // throws.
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
                    if (AccountGrid.SelectedRows.Count == 1)
                    {
                        entryId = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Outlook.PostItem account = olapp.Session.GetItemFromID(entryId, StoreId);

                        // Account rows fill only the account, ownership and team fields.
                        task.UserProperties.Find("Account Name").Value = account.UserProperties.Find("Account Name").Value;
                        task.UserProperties.Find("AccountID").Value = account.UserProperties.Find("AccountID").Value;
                        task.UserProperties.Find("Account Manager").Value = account.UserProperties.Find("Account Manager").Value;
                        task.UserProperties.Find("Team").Value = account.UserProperties.Find("Team").Value;
                        task.UserProperties.Find("Alignment").Value = account.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 6:
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        entryId = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                        Outlook.PostItem inquiry = olapp.Session.GetItemFromID(entryId, StoreId);

                        // The inquiry's fields are copied in a different order than elsewhere, but
                        // the same seven names are set.
                        task.UserProperties.Find("Account Name").Value = inquiry.UserProperties.Find("Account Name").Value;
                        task.UserProperties.Find("Contact Name").Value = inquiry.UserProperties.Find("Contact Name").Value;
                        task.UserProperties.Find("ContactID").Value = inquiry.UserProperties.Find("ContactID").Value;
                        task.UserProperties.Find("AccountID").Value = inquiry.UserProperties.Find("AccountID").Value;
                        task.UserProperties.Find("Account Manager").Value = inquiry.UserProperties.Find("Account Manager").Value;
                        task.UserProperties.Find("Team").Value = inquiry.UserProperties.Find("Team").Value;
                        task.UserProperties.Find("Alignment").Value = inquiry.UserProperties.Find("Alignment").Value;
                    }
                    break;

                // Tab 0, tab 5 and any other index leave the task unfilled.
                default:
                    break;
            }
            // Cleared so the task window is not held behind this form.
            this.TopMost = false;
            // The same late-bound wrapper as the appointment path shows the task, so the same
            // ProgID must be registered.
            dynamic safeItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");

            safeItem.Item = task;
            safeItem.Display();

            // These assignments only drop references; nothing here saves or closes the task.
            safeItem = null;
            task = null;
            tasksFolder = null;
        }
        #endregion
    }
}
