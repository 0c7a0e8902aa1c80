/*
 * Opens a record chosen from a search dialog, with the folder picked by the active tab. The click
 * handler reads a folder entry ID and store ID from the current user's registry and binds
 * HostFolder to that folder through Outlook interop. It then points a late-bound ContactList.List
 * search dialog at the folder that matches Tabs.SelectedIndex. If the dialog is not cancelled, the
 * entry ID in column 7 of the first result row is resolved in the same store and the item is
 * displayed. HostFolder is reassigned on every click, so later code sees the folder from the most
 * recent search.
 */
using System;
using Microsoft.Office.Interop.Outlook;
using System.Data;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Net.Mail;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using MetroFramework;
using MetroFramework.Forms;


namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {

        private void metroLink12_Click(object sender, EventArgs e)
        {
            // Both values must exist under this key. OpenSubKey returns null for a missing key and
            // GetValue returns null for a missing value, so either case throws a
            // NullReferenceException before any dialog opens.
            Microsoft.Win32.RegistryKey x = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");

            String hostfolderid = x.GetValue("AccountProfileFolderID").ToString();
            String hoststoreid = x.GetValue("SalesOutlookStoreID").ToString();

            // Outlook runs as a single instance, so this attaches to a running Outlook or starts
            // one; every lookup below goes through its Session.
            Microsoft.Office.Interop.Outlook.Application oApp = new Microsoft.Office.Interop.Outlook.Application();

            // GetFolderFromID needs both the entry ID and the store ID. The as-cast leaves
            // HostFolder null if the result is not a Folder, and every tab block below
            // dereferences it.
            HostFolder = oApp.Session.GetFolderFromID(hostfolderid, hoststoreid) as Folder;

            // Created by ProgID and held as dynamic, so FolderID, StoreID, searchany, DialogCancel
            // and slist are resolved only at runtime.
            dynamic searchList = Microsoft.VisualBasic.Interaction.CreateObject("ContactList.List");

            #region Lead New Data
            // SelectedIndex holds one value, so at most one of the seven blocks runs. Indexes
            // outside 0 to 6 open no dialog.
            if (Tabs.SelectedIndex == 2)//  Leads  ////////////////////////////////////////////////////////////////////////////////////
            {
                // Leads is reached through HostFolder.Parent, making it a sibling of the host
                // folder; the other tabs use subfolders of the host or the host itself.
                MAPIFolder leadsFolder = HostFolder.Parent.Folders["Leads"] as MAPIFolder;

                String fid = leadsFolder.EntryID;

                // FolderID and StoreID must be set before searchany so the dialog searches this
                // folder in this store.
                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Leads", "Contact List");

                if (searchList.DialogCancel != true)
                {

                    // Only row 0 of slist is read, and its column 7 is taken as the item's entry
                    // ID. Any other rows are ignored.
                    string eid = searchList.slist[0, 7];
                    // The direct cast throws InvalidCastException if the entry ID resolves to
                    // something other than a contact.
                    ContactItem foundItem = (ContactItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    // Passing false makes the inspector non-modal, so the handler continues and
                    // returns while the item stays open.
                    foundItem.Display(false);
                }
            }// Leads //////////////////////////////////////////////////////////////////////////////////////////////////////////////////// Leads
            #endregion
            
            #region Opportunity New Data
            
            if (Tabs.SelectedIndex == 1)//  Opportunities  ///////////////////////////////////////////////////////////////////////////
            {
                // Opportunity records are cast to PostItem, not ContactItem, so this folder is
                // expected to hold post items.
                MAPIFolder opps = HostFolder.Folders["Opportunities"];

                String fid = opps.EntryID;

                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Opportunities", "Opportunity List");
                if (searchList.DialogCancel != true)
                {
                    string eid = searchList.slist[0, 7];
                    PostItem foundItem = (PostItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    foundItem.Display(false);
                }
            }// Opportunity Data ///////////////////////////////////////////////////////////////////////////////////////////////////////////   Opportunities
            #endregion
            
            #region Account Profile Data
            
            // Tab 0 and tab 4 run the same search on HostFolder itself with the same dialog text.
            if (Tabs.SelectedIndex == 0) //Account Profile //////////////////////////////////////////////////////////////////////
            {
                String fid = HostFolder.EntryID;

                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Accounts", "Account List");

                if (searchList.DialogCancel != true)
                
                {

                    string eid = searchList.slist[0, 7];
                    PostItem foundItem = (PostItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    foundItem.Display(false);
                }

            }// Account Profile ///////////////////////////////////////////////////////////////////////////////////  Account Profile

            #endregion
            
            #region Contacts - Accounts New Data

           
            if (Tabs.SelectedIndex == 3) //Contacts - Accounts //////////////////////////////////////////////////////////////////////
            {
                // The folder is looked up by display name, so renaming "Account Contacts" in
                // Outlook breaks this tab.
                MAPIFolder contactsFolder = HostFolder.Folders["Account Contacts"];

                String fid = contactsFolder.EntryID;

                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Contacts", "Contact List");

                if (searchList.DialogCancel != true)
                {

                    string eid = searchList.slist[0, 7];
                    ContactItem foundItem = (ContactItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    foundItem.Display(false);
                }
            }// Contact Accounts ///////////////////////////////////////////////////////////////////////////////////  Contacts - Accounts
            #endregion
            #region Accounts New Data

            
            
            if (Tabs.SelectedIndex == 4) //Accounts //////////////////////////////////////////////////////////////////////
            {
                String fid = HostFolder.EntryID;

                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Accounts", "Account List");

                if (searchList.DialogCancel != true)
                {

                    string eid = searchList.slist[0, 7];
                    PostItem foundItem = (PostItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    foundItem.Display(false);
                }
            }// Accounts ///////////////////////////////////////////////////////////////////////////////////  Accounts

            #endregion
            #region Notes New Data
                       
            if (Tabs.SelectedIndex == 5) //Notes //////////////////////////////////////////////////////////////////////
            {
                // The dialog title says Activities, but the search is scoped to the Notes
                // subfolder.
                MAPIFolder notes = HostFolder.Folders["Notes"];
                String fid = notes.EntryID;

                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Activities", "Notes List");

                if (searchList.DialogCancel != true)
                {
                    string eid = searchList.slist[0, 7];
                    PostItem foundItem = (PostItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    foundItem.Display(false);
                }
            }// Notes ///////////////////////////////////////////////////////////////////////////////////  Notes
            #endregion

            #region  Inquiries New Records

            if (Tabs.SelectedIndex == 6) //Inquiries //////////////////////////////////////////////////////////////////////
            {
                // The Inquiries tab searches the Customer Service subfolder.
                MAPIFolder serviceFolder = HostFolder.Folders["Customer Service"];
                String fid = serviceFolder.EntryID;

                searchList.FolderID = fid;
                searchList.StoreID = hoststoreid;

                searchList.searchany("Search Inquiries", "Inquiry List");

                if (searchList.DialogCancel != true)
                {
                    string eid = searchList.slist[0, 7];
                    PostItem foundItem = (PostItem)oApp.Session.GetItemFromID(eid, hoststoreid);
                    foundItem.Display(false);

                    // This check runs after the item is already displayed, so a blank name only
                    // produces a message and does not stop the item from opening.
                    try
                    {
                        if (searchList.slist[0, 0] == "")
                        {
                            MessageBox.Show("Name Cannot be Blank, Try Again", "SalesOutlook");
                        }
                    }
                    catch (IndexOutOfRangeException)
                    {
                        MessageBox.Show("Name Cannot be Blank, Try Again", "SalesOutlook");
                    }
                }
            }// Inquiries ///////////////////////////////////////////////////////////////////////////////////  Inquiries

            #endregion

            // This drops only the local reference. HostFolder still holds a folder from this
            // session after the handler returns.
            oApp = null;        // release for dotnet - set to null
        }
    }
}
