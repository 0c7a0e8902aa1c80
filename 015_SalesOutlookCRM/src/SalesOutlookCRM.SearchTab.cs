/*
 * Handles a click on the search tab by reading the CRM folder and store IDs from the current
 * user's registry and resolving that folder through the Outlook session into the HostFolder field.
 * It then creates a list dialog by COM ProgID and binds it late through dynamic. The selected tab
 * index picks which folder the dialog searches, and a confirmed choice is opened from the entry ID
 * the dialog returns. Afterwards the first column of the chosen row is checked, and a warning is
 * shown when it is blank.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data;
using MetroFramework.Forms;
using MetroFramework.Components;
using MetroFramework;
using System.Security.Cryptography;
using Outlook = Microsoft.Office.Interop.Outlook;
using System.Data.SqlClient;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Needs olapp to hold a live Outlook application before the click, and leaves HostFolder
        /// set to the resolved account folder whenever the lookup succeeds, whatever happens later
        /// in the method.
        /// </summary>
        private void SearchTab_Click(object sender, EventArgs e)
        {
            try
            {
                Microsoft.Win32.RegistryKey regkey;
                string FullFolderID;
                string StoreID;

                // OpenSubKey returns null when the key is absent, so the GetValue call below would
                // then throw; that, and a missing value, end the handler through the outer catch
                // without any message.
                regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
                FullFolderID = regkey.GetValue("AccountProfileFolderID").ToString();
                StoreID = regkey.GetValue("SalesOutlookStoreID").ToString();
                // GetFolderFromID needs both the folder entry ID and the store ID; the store ID is
                // kept and reused for every folder and item lookup below.
                HostFolder = olapp.Session.GetFolderFromID(FullFolderID, StoreID) as Outlook.Folder;


                dynamic oDlg;
                string OpenItemID;

                // The dialog is created by ProgID at runtime, so its members FolderID, StoreID,
                // searchany, DialogCancel and slist are bound only when called, and a missing
                // member fails at runtime, not at compile time.
                oDlg = Microsoft.VisualBasic.Interaction.CreateObject("ContactList.List");

                // Tab index maps to folder: 0 and 4 use the host folder itself, while 1, 3, 5 and
                // 6 use named subfolders of it. Index 2 uses the Leads folder under the host
                // folder's parent, and an index above 6 runs no search at all.
                switch (Tabs.SelectedIndex)
                {
                    case 0:
                        {
                            FullFolderID = HostFolder.EntryID;
                            // FolderID and StoreID are set before searchany, which receives the
                            // dialog title and the list caption.
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Accounts", "Account List");
                            if (oDlg.DialogCancel == false)
                            {
                                // Column 7 of row 0 in slist is passed to GetItemFromID as the
                                // entry ID of the chosen item.
                                OpenItemID = oDlg.slist[0, 7];
                                // The as cast yields null when the item is not a PostItem, and
                                // Display on that null then throws into the outer catch.
                                Outlook.PostItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.PostItem;
                                FoundItem.Display();
                            }
                        }
                        break;
                    case 1:
                        {
                            Outlook.Folder OppFolder = HostFolder.Folders["Opportunities"] as Outlook.Folder;
                            FullFolderID = OppFolder.EntryID;
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Opportunities", "Opportunity List");
                            if (oDlg.DialogCancel == false)
                            {
                                OpenItemID = oDlg.slist[0, 7];
                                Outlook.PostItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.PostItem;
                                // Display(false) shows the item modeless, which is also what the
                                // parameterless Display calls in the other branches do.
                                FoundItem.Display(false);
                            }
                        }
                        break;
                    case 2:
                        {
                            // Leads is looked up under HostFolder.Parent, so it sits beside the
                            // account folder rather than inside it.
                            Outlook.Folder LeadFolder = HostFolder.Parent.Folders["Leads"] as Outlook.Folder;
                            FullFolderID = LeadFolder.EntryID;
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Leads", "Contact List");
                            if (oDlg.DialogCancel == false)
                            {
                                OpenItemID = oDlg.slist[0, 7];
                                // Lead and contact searches cast the result to ContactItem, while
                                // the other branches expect PostItem.
                                Outlook.ContactItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.ContactItem;
                                FoundItem.Display();
                            }
                        }
                        break;
                    case 3:
                        {
                            Outlook.Folder ContactFolder = HostFolder.Folders["Account Contacts"] as Outlook.Folder;
                            FullFolderID = ContactFolder.EntryID;
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Contacts", "Contact List");
                            if (oDlg.DialogCancel == false)
                            {
                                OpenItemID = oDlg.slist[0, 7];
                                Outlook.ContactItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.ContactItem;
                                FoundItem.Display();
                            }
                        }
                        break;
                    case 4:
                        {
                            // Index 4 repeats the account search of index 0 with the same folder
                            // and captions.
                            FullFolderID = HostFolder.EntryID;
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Accounts", "Account List");
                            if (oDlg.DialogCancel == false)
                            {
                                OpenItemID = oDlg.slist[0, 7];
                                Outlook.PostItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.PostItem;
                                FoundItem.Display();
                            }
                        }
                        break;
                    case 5:
                        {
                            Outlook.Folder NotesFolder = HostFolder.Folders["Notes"] as Outlook.Folder;
                            FullFolderID = NotesFolder.EntryID;
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Activities", "Notes List");
                            if (oDlg.DialogCancel == false)
                            {
                                OpenItemID = oDlg.slist[0, 7];
                                Outlook.PostItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.PostItem;
                                FoundItem.Display(false);
                            }
                        }
                        break;
                    case 6:
                        {
                            Outlook.Folder FeedbackFolder = HostFolder.Folders["Customer Service"] as Outlook.Folder;
                            FullFolderID = FeedbackFolder.EntryID;
                            oDlg.FolderID = FullFolderID;
                            oDlg.StoreID = StoreID;
                            oDlg.searchany("Search Inquiries", "Inquiry List");
                            if (oDlg.DialogCancel == false)
                            {
                                OpenItemID = oDlg.slist[0, 7];
                                Outlook.PostItem FoundItem = olapp.Session.GetItemFromID(OpenItemID, StoreID) as Outlook.PostItem;
                                FoundItem.Display(false);
                            }
                        }

                        break;
                }
                // This check runs after the chosen item has already been displayed, so it only
                // warns and does not undo the open. An IndexOutOfRangeException from reading slist
                // gives the same warning.
                try
                {
                    if (oDlg.DialogCancel == false)
                    {
                        if (oDlg.slist[0, 0] == "")
                        {
                            MessageBox.Show("Name Cannot be Blank, Try Again", "SalesOutlook");
                        }
                    }
                }
                catch (IndexOutOfRangeException)
                {
                    MessageBox.Show("Name Cannot be Blank, Try Again", "SalesOutlook");
                }
            }
            catch
            {
            }

        }
    }
}
