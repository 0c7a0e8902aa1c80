/*
 * Lets the user pick a record type from a search drop-down, find one record of that type and open
 * it in Outlook. The handler reads the folder and store IDs from the registry, resolves the host
 * folder and hands the matching subfolder to a COM search dialog. If the user picks a row, the
 * selected item's entry ID is read from that row and the item is shown. SearchOpen is set for the
 * duration of the search, and the drop-down is cleared afterwards in every outcome.
 */
namespace SalesOutlookCRM
{
    using System;
    using MetroFramework.Forms;
    using Microsoft.Win32;
    using Outlook = Microsoft.Office.Interop.Outlook;

    public partial class SalesOutlookCRM : MetroForm
    {
        private void metroComboBox2_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                SearchOpen = true;
                // If this key or either value below is missing, the dereference throws, and the
                // catch closes the form.
                RegistryKey key = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
                string folderId = key.GetValue("AccountProfileFolderID").ToString();
                string storeId = key.GetValue("SalesOutlookStoreID").ToString();
                // HostFolder is a shared field that later cases treat as the account folder.
                // Opportunities, contacts and inquiries are its subfolders, while Leads sits
                // beside it under its parent.
                HostFolder = olapp.Session.GetFolderFromID(folderId, storeId) as Outlook.Folder;
                // The same late-bound dialog object serves every case. Each case sets FolderID and
                // StoreID before calling searchany with a dialog caption and a list name.
                dynamic list = Microsoft.VisualBasic.Interaction.CreateObject("ContactList.List");
                string itemId = "";

                // The drop-down's current text picks the case. Text that matches none of the five
                // labels skips the search but still runs the reset below.
                switch (SearchButton.Text)
                {
                    case "Opportunity":
                    {
                        Outlook.Folder opportunitiesFolder = HostFolder.Folders["Opportunities"] as Outlook.Folder;
                        string opportunitiesId = opportunitiesFolder.EntryID;
                        list.FolderID = opportunitiesId;
                        list.StoreID = storeId;
                        list.searchany("Search Opportunities", "Opportunity List");
                        // A cancelled dialog leaves the case without touching slist, so nothing
                        // opens.
                        if (list.DialogCancel)
                        {
                            break;
                        }
                        // Column 7 of the first result row holds the entry ID that is passed to
                        // GetItemFromID. The cast type must match the folder's items: post items
                        // for opportunities, accounts and inquiries, and contact items for leads
                        // and contacts.
                        itemId = (string)list.slist[0, 7];
                        Outlook.PostItem opportunity = (Outlook.PostItem)olapp.Session.GetItemFromID(itemId, storeId);
                        opportunity.Display(false);
                        break;
                    }
                    case "Lead":
                    {
                        // Parent is read late-bound here, because Leads is a sibling of the
                        // account folder rather than a child of it.
                        dynamic parentFolder = HostFolder.Parent;
                        Outlook.Folder leadsFolder = parentFolder.Folders["Leads"] as Outlook.Folder;
                        string leadsId = leadsFolder.EntryID;
                        list.FolderID = leadsId;
                        list.StoreID = storeId;
                        list.searchany("Search Leads", "Contact List");
                        if (list.DialogCancel)
                        {
                            break;
                        }
                        itemId = (string)list.slist[0, 7];
                        Outlook.ContactItem lead = (Outlook.ContactItem)olapp.Session.GetItemFromID(itemId, storeId);
                        lead.Display();
                        break;
                    }
                    case "Contact":
                    {
                        Outlook.Folder contactsFolder = HostFolder.Folders["Account Contacts"] as Outlook.Folder;
                        string contactsId = contactsFolder.EntryID;
                        list.FolderID = contactsId;
                        list.StoreID = storeId;
                        list.searchany("Search Contacts", "Contact List");
                        if (list.DialogCancel)
                        {
                            break;
                        }
                        itemId = (string)list.slist[0, 7];
                        Outlook.ContactItem contact = (Outlook.ContactItem)olapp.Session.GetItemFromID(itemId, storeId);
                        contact.Display();
                        break;
                    }
                    case "Account":
                    {
                        // This reuses folderId from the registry and searches the host folder
                        // itself, because accounts live directly in it.
                        folderId = HostFolder.EntryID;
                        list.FolderID = folderId;
                        list.StoreID = storeId;
                        list.searchany("Search Accounts", "Account List");
                        if (list.DialogCancel)
                        {
                            break;
                        }
                        itemId = (string)list.slist[0, 7];
                        Outlook.PostItem account = (Outlook.PostItem)olapp.Session.GetItemFromID(itemId, storeId);
                        account.Display();
                        break;
                    }
                    case "Customer Service":
                    {
                        Outlook.Folder serviceFolder = HostFolder.Folders["Customer Service"] as Outlook.Folder;
                        string serviceId = serviceFolder.EntryID;
                        list.FolderID = serviceId;
                        list.StoreID = storeId;
                        list.searchany("Search Inquiries", "Customer Inquiries List");
                        if (list.DialogCancel)
                        {
                            break;
                        }
                        itemId = (string)list.slist[0, 7];
                        Outlook.PostItem inquiry = (Outlook.PostItem)olapp.Session.GetItemFromID(itemId, storeId);
                        inquiry.Display(false);
                        break;
                    }
                }

                // Drops this reference to the COM dialog object once the chosen item has been
                // opened.
                list = null;
            }
            catch
            {
                // Any failure, such as a missing folder, an empty result or a wrong item type,
                // closes the whole form rather than just ending the search.
                Close();
            }

            // This reset runs after success, cancel or failure, so the drop-down shows no choice
            // and SearchOpen is cleared.
            SearchButton.SelectedIndex = -1;
            SearchButton.SelectedText = "";
            SearchOpen = false;
        }
    }
}
