/*
 * Opens the Outlook contact behind a double-clicked row in the lead or contact grid. Both handlers
 * first make sure the shared olapp and HostFolder still reach Outlook, rebinding them from
 * FolderID and StoreID if not. They then read the selected row's EntryID, fetch that item from the
 * store and show it through a late-bound SalesOutlookOMG.SafeContactItem COM object. The tab
 * cursor shows a busy state while this runs and is set back to a hand afterwards.
 */
using System;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;
using Excel = Microsoft.Office.Interop.Excel;
using System.Runtime.InteropServices;

using MetroFramework.Forms;
using MetroFramework.Controls;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Its cursor is switched to AppStarting while an item opens and back to Hand when the
        /// handler finishes.
        /// </summary>
        private MetroTabControl Tabs;
        /// <summary>
        /// Each row carries an "EntryID" cell that identifies the Outlook item to open.
        /// </summary>
        private MetroGrid LeadGrid;

        #region GridLoaders
        #region GridDoubleClicks

        private void AccountGrid_MouseDoubleClick(object sender, MouseEventArgs e)
        {
        }

        private void OpportunityGrid_MouseDoubleClick(object sender, MouseEventArgs e)
        {
        }

        #endregion
        #region ItemOpen
        /// <summary>
        /// Shows the contact for the single selected lead row; the same steps run in
        /// ContactGrid_DoubleClick.
        /// </summary>
        private void LeadGrid_DoubleClick(object sender, EventArgs e)
        {
            CheckOutlook();
            TopMost = false;
            Tabs.Cursor = Cursors.AppStarting;
            try
            {
                // Reading the parent folder's item count is only a liveness probe; if the COM link
                // is gone it throws, and the catch creates a new Outlook.Application and looks the
                // folder up again by FolderID and StoreID.
                int ParentItemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            // The probe runs up to three times in all, so a rebind that still leaves HostFolder
            // unreadable gets another attempt.
            try
            {
                int ParentItemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            try
            {
                int ParentItemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }

            try
            {
                TopMost = false;
                string ItemIDStr = "";
                // Zero or several selected rows open nothing.
                if (LeadGrid.SelectedRows.Count == 1)
                {
                    // A null EntryID cell makes ToString throw a NullReferenceException, which the
                    // outer catch handles by closing the form.
                    ItemIDStr = LeadGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    // Any failure looking up or displaying the item is swallowed here, so control
                    // still reaches the cursor reset.
                    try
                    {
                        Outlook.ContactItem oItem = olapp.Session.GetItemFromID(ItemIDStr, StoreID);
                        // The item is shown through this wrapper object rather than by calling
                        // Display on oItem itself.
                        dynamic o = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
                        o.Item = oItem;
                        o.Display();
                        o = null;
                        oItem = null;
                    }
                    catch
                    {
                    }
                }
            }
            catch (NullReferenceException)
            {
                this.Close();
            }
            Tabs.Cursor = Cursors.Hand;
        }

        /// <summary>
        /// Same flow as LeadGrid_DoubleClick, reading the EntryID from the ContactGrid selection
        /// instead.
        /// </summary>
        private void ContactGrid_DoubleClick(object sender, EventArgs e)
        {
            CheckOutlook();
            TopMost = false;
            Tabs.Cursor = Cursors.AppStarting;
            try
            {
                // The same liveness probe and rebind, repeated up to three times.
                int ParentItemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            try
            {
                int ParentItemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }
            try
            {
                int ParentItemCount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                olapp = (Outlook.Application)Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Outlook.Folder;
            }

            try
            {
                TopMost = false;
                string ItemIDStr = "";
                // Only an exact single-row selection opens an item.
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    ItemIDStr = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    try
                    {
                        Outlook.ContactItem oItem = olapp.Session.GetItemFromID(ItemIDStr, StoreID);
                        dynamic o = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeContactItem");
                        o.Item = oItem;
                        o.Display();
                        o = null;
                        oItem = null;
                    }
                    catch
                    {
                    }
                }
            }
            catch (NullReferenceException)
            {
                this.Close();
            }
            // Restores the hand cursor after the busy AppStarting state set at the start.
            Tabs.Cursor = Cursors.Hand;
        }
        #endregion
        #endregion
    }
}
