using MetroFramework.Forms;
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Outlook = Microsoft.Office.Interop.Outlook;
using MetroFramework.Controls;
using MetroFramework;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        private void AccountGrid_DoubleClick(object sender, EventArgs e)
        {
            CheckOutlook();
            Tabs.Cursor = Cursors.AppStarting;
            try
            {
                // The count is read only to probe the connection. Any exception here, including a
                // null HostFolder, sends control to the reconnect below.
                int check = HostFolder.Parent.Items.Count;
            }
            catch
            {
                // The result is cast to Outlook.Application, so the class id must name a class
                // implementing it. An exception thrown inside this catch is not handled and leaves
                // the handler.
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                // With as, a result that is not a Folder leaves HostFolder null, and the next
                // probe fails again.
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            try
            {
                this.TopLevel = true;
                string EntryID = "";
                //Check if a row is selected on AccountsGrid
                if (AccountGrid.SelectedRows.Count == 1)
                {
                    //get the entry on the table that the user selected
                    EntryID = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                    // Any failure to find or show the item is silently ignored, and the grid is
                    // left as is.
                    try
                    {
                        //use the stored entryid to find that Outlook item and open it
                        if (EntryID != "")
                        {
                            // If the found item is not a PostItem, the conversion throws and the
                            // empty catch below absorbs it.
                            Outlook.PostItem FoundPostItem = olapp.Session.GetItemFromID(EntryID, StoreID);
                            // The ProgID is resolved at run time. If it is not registered,
                            // CreateObject throws, and nothing opens.
                            // Declared dynamic so that Item and Display are bound late through
                            // COM.
                            dynamic sPostItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");

                            sPostItem.Item = FoundPostItem;
                            sPostItem.Display();

                            // This only drops the references. The COM wrappers are released when
                            // collected.
                            sPostItem = null;
                            FoundPostItem = null;
                        }
                    }
                    catch { }
                }
                // This is reached only when nothing above threw.
                Tabs.Cursor = Cursors.Hand;
            }
            catch (NullReferenceException)
            {
                // Only a NullReferenceException, for example from a null EntryID cell, closes the
                // whole window. Other exceptions propagate.
                this.Close();
            }
            this.TopLevel = true;
        }
        private void ActivityGrid_DoubleClick(object sender, EventArgs e)
        {
            CheckOutlook();
            this.TopMost = true;
            Tabs.Cursor = Cursors.AppStarting;
            try
            {
                int check = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            try
            {
                // Cleared before the item is displayed, so this form does not stay above the
                // item's window.
                this.TopMost = false;
                string EntryID = "";
                //Check if a row is selected on ActivityGrid
                if (ActivityGrid.SelectedRows.Count == 1)
                {
                    //get the entry on the table that the user selected
                    EntryID = ActivityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    try
                    {
                        //use the stored entryid to find that Outlook item
                        Outlook.PostItem FoundPostItem = olapp.Session.GetItemFromID(EntryID, StoreID);
                        dynamic sPostItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                        // assign the post item to our COM object
                        sPostItem.Item = FoundPostItem;
                        //open form
                        sPostItem.Display();

                        sPostItem = null;
                        FoundPostItem = null;
                    }
                    catch { }
                }
            }
            catch (NullReferenceException)
            {
                this.Close();
            }
            Tabs.Cursor = Cursors.Hand;
        }
        private void CustomerServiceGrid_DoubleClick(object sender, EventArgs e)
        {
            CheckOutlook();
            this.TopMost = false;
            Tabs.Cursor = Cursors.AppStarting;
            //try and use our hostfolder to check the connection
            // if this fails for whatever reason creates a connection to outlook and then connects to the correct folder
            try
            {
                int check = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }

            //try and use our hostfolder to check the connection
            // if this fails for whatever reason creates a connection to outlook and then connects to the correct folder
            try
            {
                // If the first probe succeeded or reconnected, this one only reads the count
                // again.
                int check = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }

            //try and use our hostfolder to check the connection
            // if this fails for whatever reason creates a connection to outlook and then connects to the correct folder
            try
            {
                int check = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            try
            {
                this.TopMost = false;
                string EntryID = "";
                //Check if a row is selected on CustomerServiceGrid
                if (CustomerServiceGrid.SelectedRows.Count == 1)
                {
                    //get the entry on the table that the user selected
                    EntryID = CustomerServiceGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    try
                    {
                        //use the stored entryid to find that Outlook item
                        Outlook.PostItem FoundPostItem = olapp.Session.GetItemFromID(EntryID, StoreID);
                        dynamic sPostItem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                        // assign the post item to our COM object
                        sPostItem.Item = FoundPostItem;
                        //open form
                        sPostItem.Display();

                        sPostItem = null;
                        FoundPostItem = null;
                    }
                    catch { }
                }
            }
            catch (NullReferenceException)
            {
                this.Close();
            }
            Tabs.Cursor = Cursors.Hand;
        }
    }
}
