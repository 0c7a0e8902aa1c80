/*
 * Creates new Outlook items for the CRM window. One handler adds a blank item of a custom message
 * class to the folder that matches the selected tab. The other creates a note and pre-fills it
 * from the record selected in that tab's grid. Both handlers first reread two IDs from the current
 * user's registry and resolve the shared HostFolder field through olapp, so HostFolder is
 * reassigned on every click, and any exception closes the form. A BackgroundWorker handler runs
 * LoadGrids on the worker's thread.
 */
using Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {
        /// <summary>
        /// The selected tab index picks both the target folder and the message class passed to
        /// Items.Add. Index 0 and any index above 6 reach the default case and create nothing.
        /// </summary>
        private void NewItem_Click(object sender, EventArgs e)
        {
            try
            {
                // OpenSubKey returns null when the key is absent, and GetValue returns null for a
                // missing value. Either way the next ToString call throws, and the catch closes
                // the form.
                var key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");

                string ProfileFolderID = key.GetValue("AccountProfileFolderID").ToString();
                string SalesOutlookStoreID = key.GetValue("SalesOutlookStoreID").ToString();

                // The folder is looked up by entry ID inside the given store. The "as" cast yields
                // null if the result is not a Folder, which makes the later Folders lookups throw.
                HostFolder = olapp.Session.GetFolderFromID(ProfileFolderID, SalesOutlookStoreID) as Folder;

                switch (Tabs.SelectedIndex)
                {
                    case 1:
                        {

                            // Subfolders are found by display name, so renaming the Opportunities
                            // folder in Outlook sends this click to the catch.
                            Folder lFolder = HostFolder.Folders["Opportunities"] as Folder;
                            PostItem lItem = lFolder.Items.Add("IPM.Post.Opportunity");
                            lItem.Display();
                            lItem.Display();
                            lFolder = null;
                        }

                        break;
                    case 2:
                        {

                            // Leads are the one case looked up in HostFolder's parent, so they sit
                            // beside the profile folder rather than inside it.
                            Folder lFolder = HostFolder.Parent.Folders["Leads"] as Folder;

                            ContactItem lItem = lFolder.Items.Add("IPM.Contact.Lead");
                            lItem.Display();
                            lItem.Display();
                            lFolder = null;
                            break;

                        }
                    case 3:
                        {
                            Folder lFolder = HostFolder.Folders["Account Contacts"] as Folder;

                            ContactItem lItem = lFolder.Items.Add("IPM.Contact.Account Contact");
                            // FirstOpen is cleared before the item is shown, so only the first
                            // contact created takes this branch and every later one goes straight
                            // to Display.
                            if (FirstOpen)
                            {
                                FirstOpen = false;
                                // The window state is captured before minimizing so it can be
                                // restored afterwards. For example, Maximized goes to Minimized,
                                // then Normal, then back to Maximized, while a Normal or Minimized
                                // form ends up Normal.
                                FormWindowState winState = this.WindowState;

                                lItem.Display();

                                this.WindowState = FormWindowState.Minimized;
                                switch (winState)
                                {

                                    case FormWindowState.Maximized:
                                        this.WindowState = FormWindowState.Normal;
                                        this.WindowState = FormWindowState.Maximized;
                                        break;
                                    default:
                                        this.WindowState = FormWindowState.Normal;
                                        break;
                                }


                            }
                            else
                            {
                                lItem.Display();
                            }

                            break;
                        }
                    case 4:
                        {
                            // Account items are added directly to HostFolder itself, not to a
                            // named subfolder.
                            PostItem lItem = HostFolder.Items.Add("IPM.Post.SalesOutlook_2000");
                            lItem.Display();
                            lItem.Display();

                            break;
                        }
                    case 5:

                        {


                            // Notes created from this tab start blank; metroLink9_Click_1 creates
                            // notes in the same folder but fills them from a grid selection.
                            Folder lFolder = HostFolder.Folders["Notes"] as Folder;

                            PostItem lItem = lFolder.Items.Add("IPM.Post.Note");
                            lItem.Display();
                            lItem.Display();
                            lFolder = null;
                            break;
                        }
                    case 6:

                        {
                            Folder lFolder = HostFolder.Folders["Customer Service"] as Folder;

                            PostItem lItem = lFolder.Items.Add("IPM.Post.CustomerService");
                            lItem.Display();
                            lItem.Display();
                            lFolder = null;
                            break;
                        }

                    default:
                        break;
                }
            }
            catch
            {
                // Any failure closes the whole form, including a missing registry value, a renamed
                // folder or an unregistered message class.
                this.Close();
            }
        }

        /// <summary>
        /// DoWork runs on a thread-pool thread owned by the BackgroundWorker, so LoadGrids executes
        /// off the UI thread here.
        /// </summary>
        private void backgroundWorker1_DoWork_1(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = (BackgroundWorker)sender;
            LoadGrids();
        }



        /// <summary>
        /// A note is always created in the Notes folder. Its linking properties are copied only
        /// when tab 1, 3, 4 or 6 is active and its grid has exactly one selected row; otherwise the
        /// note is shown blank.
        /// </summary>
        private void metroLink9_Click_1(object sender, EventArgs e)
        {
            try
            {

                var key = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");

                string ProfileFolderID = key.GetValue("AccountProfileFolderID").ToString();
                string SalesOutlookStoreID = key.GetValue("SalesOutlookStoreID").ToString();

                HostFolder = olapp.Session.GetFolderFromID(ProfileFolderID, SalesOutlookStoreID) as Folder;

                Folder lFolder = HostFolder.Folders["Notes"] as Folder;

                // The note is added before the tab switch, so a blank note still exists and is
                // displayed when nothing is copied into it.
                PostItem lItem = lFolder.Items.Add("IPM.Post.Note");

                string entryid = "";

                switch (Tabs.SelectedIndex)
                {
                    case 1:
                        {
                            // With zero rows, or two or more, selected, the copy is skipped rather
                            // than guessing which record to use.
                            if (OpportunityGrid.SelectedRows.Count == 1)
                            {
                                // The grid's EntryID column supplies the Outlook entry ID of the
                                // record. A null cell value throws on ToString and closes the
                                // form.
                                entryid = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                                // The record is fetched from the same store as HostFolder.
                                // Assigning it to PostItem throws if the entry is a different item
                                // type.
                                PostItem lRecord = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                                // UserProperties.Find returns null when the item has no property
                                // of that name, so each line needs the property to be defined on
                                // both the record's form and the note's form. If it is missing,
                                // the .Value access throws and the form closes.
                                lItem.UserProperties.Find("Account Name").Value = lRecord.UserProperties.Find("Account Name").Value;
                                lItem.UserProperties.Find("AccountID").Value = lRecord.UserProperties.Find("AccountID").Value;
                                lItem.UserProperties.Find("Contact Name").Value = lRecord.UserProperties.Find("Contact Name").Value;
                                lItem.UserProperties.Find("ContactID").Value = lRecord.UserProperties.Find("ContactID").Value;
                                lItem.UserProperties.Find("Opportunity Name").Value = lRecord.UserProperties.Find("Opportunity Name").Value;
                                lItem.UserProperties.Find("OppID").Value = lRecord.UserProperties.Find("OppID").Value;
                                lItem.UserProperties.Find("Account Manager").Value = lRecord.UserProperties.Find("Account Manager").Value;
                                lItem.UserProperties.Find("Team").Value = lRecord.UserProperties.Find("Team").Value;
                                lItem.UserProperties.Find("Alignment").Value = lRecord.UserProperties.Find("Alignment").Value;
                            }

                            break;
                        }
                    case 3:
                        {
                            if (ContactGrid.SelectedRows.Count == 1)
                            {
                                entryid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                                // Contact records are ContactItem, so their account and contact
                                // names come from the built-in CompanyName and FullName fields
                                // rather than from user properties.
                                ContactItem lRecord = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                                lItem.UserProperties.Find("Account Name").Value = lRecord.CompanyName;
                                lItem.UserProperties.Find("AccountID").Value = lRecord.UserProperties.Find("AccountID").Value;
                                lItem.UserProperties.Find("Contact Name").Value = lRecord.FullName;
                                lItem.UserProperties.Find("ContactID").Value = lRecord.UserProperties.Find("ContactID").Value;
                                lItem.UserProperties.Find("Account Manager").Value = lRecord.UserProperties.Find("Account Manager").Value;
                                lItem.UserProperties.Find("Team").Value = lRecord.UserProperties.Find("Team").Value;
                                lItem.UserProperties.Find("Alignment").Value = lRecord.UserProperties.Find("Alignment").Value;

                            }

                            break;

                        }
                    case 4:
                        {
                            if (AccountGrid.SelectedRows.Count == 1)
                            {
                                entryid = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                                PostItem lRecord = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                                // Account records carry no contact or opportunity fields, so only
                                // the five account-level properties are copied.
                                lItem.UserProperties.Find("Account Name").Value = lRecord.UserProperties.Find("Account Name").Value;
                                lItem.UserProperties.Find("AccountID").Value = lRecord.UserProperties.Find("AccountID").Value;
                                lItem.UserProperties.Find("Account Manager").Value = lRecord.UserProperties.Find("Account Manager").Value;
                                lItem.UserProperties.Find("Team").Value = lRecord.UserProperties.Find("Team").Value;
                                lItem.UserProperties.Find("Alignment").Value = lRecord.UserProperties.Find("Alignment").Value;

                            }
                            break;
                        }
                    case 6:
                        {
                            if (CustomerServiceGrid.SelectedRows.Count == 1)
                            {
                                entryid = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                                PostItem lRecord = olapp.Session.GetItemFromID(entryid, SalesOutlookStoreID);
                                // Customer service records supply account and contact links but no
                                // opportunity fields.
                                lItem.UserProperties.Find("Account Name").Value = lRecord.UserProperties.Find("Account Name").Value;
                                lItem.UserProperties.Find("Contact Name").Value = lRecord.UserProperties.Find("Contact Name").Value;
                                lItem.UserProperties.Find("ContactID").Value = lRecord.UserProperties.Find("ContactID").Value;
                                lItem.UserProperties.Find("AccountID").Value = lRecord.UserProperties.Find("AccountID").Value;
                                lItem.UserProperties.Find("Account Manager").Value = lRecord.UserProperties.Find("Account Manager").Value;
                                lItem.UserProperties.Find("Team").Value = lRecord.UserProperties.Find("Team").Value;
                                lItem.UserProperties.Find("Alignment").Value = lRecord.UserProperties.Find("Alignment").Value;

                            }
                            break;
                        }
                    default:
                        break;
                }

                // Clearing TopMost stops this form from staying above the note window that is
                // opened next.
                TopMost = false;


                // The wrapper class must be registered under this ProgID. If it is not,
                // CreateObject throws, and the catch closes the
                // window. The note is shown through the wrapper with lItem as its item, not by
                // calling Display on lItem itself.
                var factoryInstance = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");


                // The COM object is used through dynamic, so Item and Display are bound at run
                // time. A wrapper without these members throws, and the catch closes the window.
                dynamic SafePostItem = factoryInstance;
                SafePostItem.Item = lItem;
                SafePostItem.Display();
                factoryInstance = null;

                lItem = null;
            }
            catch
            {
                this.Close();
            }
        }
    }
}
