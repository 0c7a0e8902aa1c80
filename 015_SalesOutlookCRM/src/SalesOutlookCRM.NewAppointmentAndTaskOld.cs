using MetroFramework.Forms;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using System;
using System.Data;
using System.Windows.Forms;
using MetroFramework.Components;
using System.Security.Permissions;
using Office = Microsoft.Office.Interop.Outlook;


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
            // Builds a calendar appointment from the record selected on the current tab and opens
            // it for editing. The appointment is created in the default Calendar folder, not in
            // the configured SalesOutlook folder.
            Microsoft.Win32.RegistryKey key;
            string EntryId;
            string StoreId;

            // Both the key and its two values must exist under HKCU. A missing key leaves key
            // null, and a missing value makes ToString throw, before any item is created.
            key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            EntryId = key.GetValue("AccountProfileFolderID").ToString();
            StoreId = key.GetValue("SalesOutlookStoreID").ToString();
            // GetFolderFromID throws if the entry ID and store ID do not resolve to a folder in
            // the current session.
            HostFolder = olapp.Session.GetFolderFromID(EntryId, StoreId) as Microsoft.Office.Interop.Outlook.Folder;
            Office.Folder senditems = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar) as Office.Folder;
            // The custom message class has to define every user property that is looked up below.
            // Find returns null for an undefined name, so setting Value on it throws.
            Office.AppointmentItem e15 = senditems.Items.Add("IPM.Appointment.SalesOutlookAppt");
            string e13 = "";

            // Index 1 is opportunities, 3 contacts, 4 accounts and 6 customer service. On any
            // other tab, or with zero or several rows selected, the appointment is still
            // displayed, just without pre-filled fields.
            switch (Tabs.SelectedIndex)
            {
                case 1:
                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {
                        // The hidden EntryID column holds the Outlook entry ID. The record is
                        // resolved against the store ID read from the registry, so it must live in
                        // that store.
                        e13 = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Office.PostItem uo = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = uo.UserProperties.Find("Account Name").Value;
                        e15.UserProperties.Find("AccountID").Value = uo.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Contact Name").Value = uo.UserProperties.Find("Contact Name").Value;
                        e15.UserProperties.Find("ContactID").Value = uo.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("Opportunity Name").Value = uo.UserProperties.Find("Opportunity Name").Value;
                        e15.UserProperties.Find("OppID").Value = uo.UserProperties.Find("OppID").Value;
                        e15.UserProperties.Find("Account Manager").Value = uo.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = uo.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = uo.UserProperties.Find("Alignment").Value;

                    }
                    break;

                case 3:
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        e13 = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        // Contact records supply the account and contact names from the built-in
                        // CompanyName and FullName, and the IDs from user properties.
                        Office.ContactItem fe = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = fe.CompanyName;
                        e15.UserProperties.Find("AccountID").Value = fe.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Contact Name").Value = fe.FullName;
                        e15.UserProperties.Find("ContactID").Value = fe.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("Account Manager").Value = fe.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = fe.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = fe.UserProperties.Find("Alignment").Value;

                    }
                    break;

                case 4:
                    if (AccountGrid.SelectedRows.Count == 1)
                    {
                        e13 = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Office.PostItem ks = olapp.Session.GetItemFromID(e13, StoreId);

                        // Account records carry no contact or opportunity, so those fields stay
                        // empty on the new item.
                        e15.UserProperties.Find("Account Name").Value = ks.UserProperties.Find("Account Name").Value;
                        e15.UserProperties.Find("AccountID").Value = ks.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Account Manager").Value = ks.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = ks.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = ks.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 6:
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        e13 = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                        Office.PostItem ro = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = ro.UserProperties.Find("Account Name").Value;
                        e15.UserProperties.Find("Contact Name").Value = ro.UserProperties.Find("Contact Name").Value;
                        e15.UserProperties.Find("ContactID").Value = ro.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("AccountID").Value = ro.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Account Manager").Value = ro.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = ro.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = ro.UserProperties.Find("Alignment").Value;
                    }
                    break;

                default:
                    break;
            }
            // Drops this window out of topmost so the opened item is not hidden behind it.
            this.TopMost = false;
            // CreateObject throws when no class is registered under this ProgID. The item is shown through this late-bound COM object rather than by
            // calling Display on it directly.
            dynamic aa = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");

            aa.Item = e15;
            aa.Display();

            // Clearing these only drops the managed references. The underlying COM objects are
            // released when their wrappers are collected.
            aa = null;
            e15 = null;
            senditems = null;
        }
        #endregion

        #region metroLink10_Click
        //********************************************
        // Purpose: Create Task
        //********************************************
        private void metroLink10_Click(object sender, EventArgs e)
        {
            // Builds a task from the record selected on the current tab and opens it for editing.
            // It follows the same steps as the appointment handler and has the same registry and
            // store requirements.
            Microsoft.Win32.RegistryKey key;
            string EntryId;
            string StoreId;

            key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            EntryId = key.GetValue("AccountProfileFolderID").ToString();
            StoreId = key.GetValue("SalesOutlookStoreID").ToString();
            HostFolder = olapp.Session.GetFolderFromID(EntryId, StoreId) as Microsoft.Office.Interop.Outlook.Folder;

            Office.Folder senditems = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks) as Office.Folder;
            // The custom task message class must define every user property looked up below, or
            // Find returns null and the assignment throws.
            Office.TaskItem e15 = senditems.Items.Add("IPM.Task.SalesOutlookTask");
            string e13 = "";
            // Unlike the appointment handler, this one also fills the item from the lead tab,
            // index 2.
            switch (Tabs.SelectedIndex)
            {
                
                case 1:
                    if (OpportunityGrid.SelectedRows.Count == 1)
                    {
                        e13 = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Office.PostItem so = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = so.UserProperties.Find("Account Name").Value;
                        e15.UserProperties.Find("AccountID").Value = so.UserProperties.Find("AccountID").Value;
                        // Opportunity records provide their own contact and opportunity fields,
                        // and each is copied from the property of the same name.
                        e15.UserProperties.Find("Contact Name").Value = so.UserProperties.Find("Contact Name").Value;
                        e15.UserProperties.Find("ContactID").Value = so.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("Opportunity Name").Value = so.UserProperties.Find("Opportunity Name").Value;
                        e15.UserProperties.Find("OppID").Value = so.UserProperties.Find("OppID").Value;
                        e15.UserProperties.Find("Account Manager").Value = so.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = so.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = so.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 2:
                    if (LeadGrid.SelectedRows.Count == 1)
                    {
                        e13 = LeadGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        // Lead rows resolve to contact items, so the names come from CompanyName
                        // and FullName.
                        Office.ContactItem vo = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = vo.CompanyName;
                        e15.UserProperties.Find("AccountID").Value = vo.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Contact Name").Value = vo.FullName;
                        e15.UserProperties.Find("ContactID").Value = vo.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("Account Manager").Value = vo.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = vo.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = vo.UserProperties.Find("Alignment").Value;
                    }

                    break;
                
                case 3:
                    if (ContactGrid.SelectedRows.Count == 1)
                    {
                        e13 = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Office.ContactItem ao = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = ao.CompanyName;
                        e15.UserProperties.Find("AccountID").Value = ao.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Contact Name").Value = ao.FullName;
                        e15.UserProperties.Find("ContactID").Value = ao.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("Account Manager").Value = ao.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = ao.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = ao.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 4:
                    if (AccountGrid.SelectedRows.Count == 1)
                    {
                        e13 = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        Office.PostItem xo = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = xo.UserProperties.Find("Account Name").Value;
                        e15.UserProperties.Find("AccountID").Value = xo.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Account Manager").Value = xo.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = xo.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = xo.UserProperties.Find("Alignment").Value;
                    }
                    break;

                case 6:
                    if (CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        e13 = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                        Office.PostItem fo = olapp.Session.GetItemFromID(e13, StoreId);

                        e15.UserProperties.Find("Account Name").Value = fo.UserProperties.Find("Account Name").Value;
                        // Contact fields are copied from the customer service record's own Contact
                        // Name and ContactID properties.
                        e15.UserProperties.Find("Contact Name").Value = fo.UserProperties.Find("Contact Name").Value;
                        e15.UserProperties.Find("ContactID").Value = fo.UserProperties.Find("ContactID").Value;
                        e15.UserProperties.Find("AccountID").Value = fo.UserProperties.Find("AccountID").Value;
                        e15.UserProperties.Find("Account Manager").Value = fo.UserProperties.Find("Account Manager").Value;
                        e15.UserProperties.Find("Team").Value = fo.UserProperties.Find("Team").Value;
                        e15.UserProperties.Find("Alignment").Value = fo.UserProperties.Find("Alignment").Value;
                    }
                    break;

                default:
                    break;
            }
            this.TopMost = false;
            dynamic aa = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");

            aa.Item = e15;
            aa.Display();

            aa = null;
            e15 = null;
            senditems = null;
        }
        #endregion
    }
}
