/*
 * Two click handlers on the main form open new items in folders of the SalesOutlook Outlook store.
 * Both read a folder entry ID and a store ID from a per-user registry key, resolve that folder
 * into HostFolder, and then branch on the selected tab index. The first opens a blank item whose
 * message class matches the current tab. The second creates a note, fills it from the item behind
 * the single selected grid row, and shows it through a late-bound wrapper object. HostFolder is
 * looked up again on every click, so it always reflects the registry values at that moment.
 */
using System;
using System.Windows.Forms;
using MetroFramework;
using MetroFramework.Forms;
using MetroFramework.Components;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using System.Data.OleDb;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Opens a blank item for the active tab, in that tab's folder. Each tab uses its own
        /// message class, so Outlook shows the matching custom form.
        /// </summary>
        private void metroLink3_Click(object sender, EventArgs e)
        {
            // The key holds the account profile folder's entry ID and the ID of the store that
            // contains it. GetFolderFromID needs both values to find the folder.
            RegistryKey View_Key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");

            string AcctProfFolderEntryID = View_Key.GetValue("AccountProfileFolderID").ToString();
            string SalesOutlookStoreID = View_Key.GetValue("SalesOutlookStoreID").ToString();
            // HostFolder is reassigned here on each click, before any tab branch reads it.
            this.HostFolder = olapp.Session.GetFolderFromID(AcctProfFolderEntryID, SalesOutlookStoreID) as Folder;

            int SelectedTab = this.Tabs.SelectedIndex;
            switch (SelectedTab)
            {
                // Tab 0 has no item type to create, so the handler returns without opening
                // anything.
                case 0:
                    return;
                case 1:
                    Folder opp = this.HostFolder.Folders["Opportunities"] as Folder;
                    // Items.Add creates the item from the message class string. The IPM.Post or
                    // IPM.Contact prefix decides whether a post or a contact comes back, which
                    // matches the declared variable type.
                    PostItem oppinst = opp.Items.Add("IPM.Post.Opportunity");
                    oppinst.Display();
                    opp = null;
                    break;
                case 2:
                    // Leads live in a sibling of the host folder, reached through Parent, while
                    // the other tabs use subfolders of the host folder.
                    Folder leads = this.HostFolder.Parent.Folders["Leads"] as Folder;
                    ContactItem leadinst = leads.Items.Add("IPM.Contact.Lead");
                    leadinst.Display();
                    leads = null;
                    break;
                case 3:
                    Folder con = this.HostFolder.Folders["Account Contacts"] as Folder;
                    ContactItem coninst = con.Items.Add("IPM.Contact.Account Contact");
                    coninst.Display();
                    con = null;
                    break;
                case 4:
                    // Tab 4 adds its item directly to the host folder rather than to a subfolder.
                    PostItem actinst = this.HostFolder.Items.Add("IPM.Post.SalesOutlook_2000");
                    actinst.Display();
                    break;
                case 5:
                    Folder notes = this.HostFolder.Folders["Notes"] as Folder;
                    PostItem noteinst = notes.Items.Add("IPM.Post.Note");
                    noteinst.Display();
                    notes = null;
                    break;
                case 6:
                    Folder cs = this.HostFolder.Folders["Customer Service"] as Folder;
                    PostItem csinst = cs.Items.Add("IPM.Post.CustomerService");
                    csinst.Display();
                    cs = null;
                    break;
            }
        }

        /// <summary>
        /// Opens a new note. When exactly one row is selected on tab 1, 3, 4 or 6, the note first
        /// receives the identifying user properties of that row's item, so it refers to the same
        /// account, contact or opportunity.
        /// </summary>
        private void metroLink9_Click(object sender, EventArgs e)
        {
            RegistryKey View_Key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");

            string AcctProfFolderEntryID = View_Key.GetValue("AccountProfileFolderID").ToString();
            string SalesOutlookStoreID = View_Key.GetValue("SalesOutlookStoreID").ToString();
            this.HostFolder = olapp.Session.GetFolderFromID(AcctProfFolderEntryID, SalesOutlookStoreID) as Folder;

            // The note is created before the tab check. On tabs 0, 2 and 5, or when zero or
            // several rows are selected, it is still shown, just without any copied fields.
            Folder notes = this.HostFolder.Folders["Notes"] as Folder;
            PostItem noteinst = notes.Items.Add("IPM.Post.Note");

            string entryid = "";

            int SelectedTab = this.Tabs.SelectedIndex;
            switch (SelectedTab)
            {
                case 0:
                    break;
                case 1:
                    if (this.OpportunityGrid.SelectedRows.Count == 1)
                    {
                        // The grid keeps each item's Outlook entry ID in a column named EntryID.
                        // Together with the store ID, it locates the item behind the row.
                        entryid = this.OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem opp = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                        // Find looks up a user property by name. Each copy depends on both the
                        // source item and the note defining the named property.
                        noteinst.UserProperties.Find("Account Name").Value = opp.UserProperties.Find("Account Name").Value;
                        noteinst.UserProperties.Find("AccountID").Value = opp.UserProperties.Find("AccountID").Value;
                        noteinst.UserProperties.Find("Contact Name").Value = opp.UserProperties.Find("Contact Name").Value;
                        noteinst.UserProperties.Find("ContactID").Value = opp.UserProperties.Find("ContactID").Value;
                        noteinst.UserProperties.Find("Opportunity Name").Value = opp.UserProperties.Find("Opportunity Name").Value;
                        noteinst.UserProperties.Find("OppID").Value = opp.UserProperties.Find("OppID").Value;
                        noteinst.UserProperties.Find("Account Manager").Value = opp.UserProperties.Find("Account Manager").Value;
                        noteinst.UserProperties.Find("Team").Value = opp.UserProperties.Find("Team").Value;
                        noteinst.UserProperties.Find("Alignment").Value = opp.UserProperties.Find("Alignment").Value;
                    }
                    break;
                case 3:
                    if (this.ContactGrid.SelectedRows.Count == 1)
                    {
                        entryid = this.ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        ContactItem cont = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                        // For contacts, the account name and contact name come from the built-in
                        // CompanyName and FullName properties rather than from user properties. No
                        // opportunity fields are copied.
                        noteinst.UserProperties.Find("Account Name").Value = cont.CompanyName;
                        noteinst.UserProperties.Find("AccountID").Value = cont.UserProperties.Find("AccountID").Value;
                        noteinst.UserProperties.Find("Contact Name").Value = cont.FullName;
                        noteinst.UserProperties.Find("ContactID").Value = cont.UserProperties.Find("ContactID").Value;
                        noteinst.UserProperties.Find("Account Manager").Value = cont.UserProperties.Find("Account Manager").Value;
                        noteinst.UserProperties.Find("Team").Value = cont.UserProperties.Find("Team").Value;
                        noteinst.UserProperties.Find("Alignment").Value = cont.UserProperties.Find("Alignment").Value;
                    }
                    break;
                case 4:
                    if (this.AccountGrid.SelectedRows.Count == 1)
                    {
                        entryid = this.AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem act = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                        // Account items supply no contact or opportunity fields, so those
                        // properties on the note keep whatever the new note already holds.
                        noteinst.UserProperties.Find("Account Name").Value = act.UserProperties.Find("Account Name").Value;
                        noteinst.UserProperties.Find("AccountID").Value = act.UserProperties.Find("AccountID").Value;
                        noteinst.UserProperties.Find("Account Manager").Value = act.UserProperties.Find("Account Manager").Value;
                        noteinst.UserProperties.Find("Team").Value = act.UserProperties.Find("Team").Value;
                        noteinst.UserProperties.Find("Alignment").Value = act.UserProperties.Find("Alignment").Value;
                    }
                    break;
                case 6:
                    if (this.CustomerServiceGrid.SelectedRows.Count == 1)
                    {
                        entryid = this.CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                        PostItem cs = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                        // Copies the same set of fields as the contact branch, but here every
                        // value is read from user properties.
                        noteinst.UserProperties.Find("Account Name").Value = cs.UserProperties.Find("Account Name").Value;
                        noteinst.UserProperties.Find("Contact Name").Value = cs.UserProperties.Find("Contact Name").Value;
                        noteinst.UserProperties.Find("ContactID").Value = cs.UserProperties.Find("ContactID").Value;
                        noteinst.UserProperties.Find("AccountID").Value = cs.UserProperties.Find("AccountID").Value;
                        noteinst.UserProperties.Find("Account Manager").Value = cs.UserProperties.Find("Account Manager").Value;
                        noteinst.UserProperties.Find("Team").Value = cs.UserProperties.Find("Team").Value;
                        noteinst.UserProperties.Find("Alignment").Value = cs.UserProperties.Find("Alignment").Value;
                    }
                    break;
            }

            // TopMost is cleared so the note window can come in front of this form.
            this.TopMost = false;
            // The wrapper is created by ProgID and late bound. If that ProgID is not registered,
            // CreateObject throws.
            dynamic oobj = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
            // The note is handed to the wrapper's Item property, and the wrapper displays it
            // instead of Display being called on the note directly.
            oobj.Item = noteinst;
            oobj.Display();
            oobj = null;
            noteinst = null;
            notes = null;
        }

    }

}
