/*
 * Four contact-panel handlers each turn the one contact selected in ContactGrid into a new linked
 * Outlook item: a note, an appointment, a task or an opportunity. Each reads the row's EntryID,
 * loads the ContactItem through olapp.Session using the shared StoreID, and adds an item of a
 * custom message class to a target folder. It then copies the same seven account and contact
 * fields onto the new item's user properties. Finally it lowers the form's TopMost and opens the
 * item through a COM object created by ProgID.
 */
using System;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Win32;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {
        #region Contact Panel Functions
        /// <summary>
        /// Creates a note for the selected contact in the "Notes" subfolder of the host folder
        /// identified by the shared FolderID and StoreID fields.
        /// </summary>
        private void metroLink7_Click(object sender, EventArgs e)
        {
            // Only NullReferenceException is caught, and its catch block is empty. A null grid
            // cell, a missing subfolder or a user property the form does not define therefore ends
            // the handler without any message.
            try
            {
                string contactid = "";
                // The handler acts only when exactly one row is selected. With 0 or 2 selected
                // rows, for example, the user gets the prompt in the else branch instead.
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    // The hidden "EntryID" column holds the Outlook entry ID. Together with
                    // StoreID it is used to fetch the full ContactItem, which supplies the values
                    // copied below.
                    contactid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    ContactItem item = olapp.Session.GetItemFromID(contactid, StoreID);
                    // HostFolder is a shared field, so this call also changes what the other
                    // handlers see in it.
                    HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Folder;
                    Folder notesfolder = HostFolder.Folders["Notes"] as Folder;
                    // Passing a message class to Items.Add creates the item from that custom form.
                    // The user properties looked up next must exist on that form, because Find
                    // returns null for a name it does not know.
                    PostItem post = notesfolder.Items.Add("IPM.Post.Note");
                    // Account Name and Contact Name come from the contact's built-in CompanyName
                    // and FullName. The other five values are copied from the contact's own user
                    // properties under the same names.
                    post.UserProperties.Find("Account Name").Value = item.CompanyName;
                    post.UserProperties.Find("AccountID").Value = item.UserProperties.Find("AccountID").Value;
                    post.UserProperties.Find("Contact Name").Value = item.FullName;
                    post.UserProperties.Find("ContactID").Value = item.UserProperties.Find("ContactID").Value;
                    post.UserProperties.Find("Alignment").Value = item.UserProperties.Find("Alignment").Value;
                    post.UserProperties.Find("Account Manager").Value = item.UserProperties.Find("Account Manager").Value;
                    post.UserProperties.Find("Team").Value = item.UserProperties.Find("Team").Value;
                    // A form left TopMost would stay in front of the item window opened next.
                    this.TopMost = false;
                    // The post is opened through a late-bound COM object created from its ProgID.
                    // That object is given the item and asked to display it, instead of calling
                    // post.Display directly.
                    dynamic safepostitem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                    safepostitem.Item = post;
                    safepostitem.Display();
                    safepostitem = null;
                    post = null;
                }
                else
                {
                    // Shown for any selection count other than one.
                    MessageBox.Show("Please Select One Contact.", "SalesOutlook", MessageBoxButtons.OK);
                }
            }
            catch (NullReferenceException)
            {
            }
        }

        /// <summary>
        /// Creates an appointment for the selected contact. Unlike the note and opportunity
        /// handlers, it stores the new item in the default Calendar folder rather than under the
        /// host folder.
        /// </summary>
        private void metroLink8_Click(object sender, EventArgs e)
        {
            try
            {
                string contactid = "";
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    contactid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    ContactItem item = olapp.Session.GetItemFromID(contactid, StoreID);
                    HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Folder;
                    Folder apptfolder = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar) as Folder;
                    // "IPM.Appointment.SalesOutlookAppt" is the custom appointment form. Its user
                    // properties receive the same seven fields copied in the note handler.
                    AppointmentItem appt = apptfolder.Items.Add("IPM.Appointment.SalesOutlookAppt");
                    appt.UserProperties.Find("Account Name").Value = item.CompanyName;
                    appt.UserProperties.Find("AccountID").Value = item.UserProperties.Find("AccountID").Value;
                    appt.UserProperties.Find("Contact Name").Value = item.FullName;
                    appt.UserProperties.Find("ContactID").Value = item.UserProperties.Find("ContactID").Value;
                    appt.UserProperties.Find("Alignment").Value = item.UserProperties.Find("Alignment").Value;
                    appt.UserProperties.Find("Account Manager").Value = item.UserProperties.Find("Account Manager").Value;
                    appt.UserProperties.Find("Team").Value = item.UserProperties.Find("Team").Value;
                    this.TopMost = false;
                    // Same late-bound display step as for notes, with the appointment ProgID.
                    dynamic safeapptitem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeAppointmentItem");
                    safeapptitem.Item = appt;
                    safeapptitem.Display();
                    safeapptitem = null;
                    appt = null;
                }
                else
                {
                    MessageBox.Show("Please Select One Contact.", "SalesOutlook", MessageBoxButtons.OK);
                }
            }
            catch (NullReferenceException)
            {
            }
        }

        /// <summary>
        /// Creates a task for the selected contact in the default Tasks folder. It never reads
        /// FolderID or sets HostFolder.
        /// </summary>
        private void metroLink6_Click(object sender, EventArgs e)
        {
            try
            {
                string contactid = "";
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    contactid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    ContactItem item = olapp.Session.GetItemFromID(contactid, StoreID);
                    Folder tasksfolder = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks) as Folder;
                    // The custom task form must define all seven user properties used below. A
                    // missing one makes Find return null and lands in the empty catch.
                    TaskItem task = tasksfolder.Items.Add("IPM.Task.SalesOutlookTask");
                    task.UserProperties.Find("Account Name").Value = item.CompanyName;
                    task.UserProperties.Find("AccountID").Value = item.UserProperties.Find("AccountID").Value;
                    task.UserProperties.Find("Contact Name").Value = item.FullName;
                    task.UserProperties.Find("ContactID").Value = item.UserProperties.Find("ContactID").Value;
                    task.UserProperties.Find("Alignment").Value = item.UserProperties.Find("Alignment").Value;
                    task.UserProperties.Find("Account Manager").Value = item.UserProperties.Find("Account Manager").Value;
                    task.UserProperties.Find("Team").Value = item.UserProperties.Find("Team").Value;
                    this.TopMost = false;
                    // Display goes through the task ProgID's COM object, in the same order as the
                    // other handlers: clear TopMost, assign Item, then call Display.
                    dynamic safetaskitem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafeTaskItem");
                    safetaskitem.Item = task;
                    safetaskitem.Display();
                    safetaskitem = null;
                    task = null;
                }
                else
                {
                    MessageBox.Show("Please Select One Contact.", "SalesOutlook", MessageBoxButtons.OK);
                }
            }
            catch (NullReferenceException)
            {
            }
        }

        /// <summary>
        /// Creates an opportunity for the selected contact as a post in the "Opportunities"
        /// subfolder of the host folder.
        /// </summary>
        private void metroLink5_Click(object sender, EventArgs e)
        {
            try
            {
                string contactid = "";
                if (ContactGrid.SelectedRows.Count == 1)
                {
                    contactid = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    ContactItem item = olapp.Session.GetItemFromID(contactid, StoreID);
                    HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Folder;
                    Folder oppsfolder = HostFolder.Folders["Opportunities"] as Folder;
                    // Uses the "IPM.Post.Opportunity" message class. It is a post item like notes,
                    // so it opens through the same post-item ProgID below.
                    PostItem post = oppsfolder.Items.Add("IPM.Post.Opportunity");
                    post.UserProperties.Find("Account Name").Value = item.CompanyName;
                    post.UserProperties.Find("AccountID").Value = item.UserProperties.Find("AccountID").Value;
                    post.UserProperties.Find("Contact Name").Value = item.FullName;
                    post.UserProperties.Find("ContactID").Value = item.UserProperties.Find("ContactID").Value;
                    post.UserProperties.Find("Alignment").Value = item.UserProperties.Find("Alignment").Value;
                    post.UserProperties.Find("Account Manager").Value = item.UserProperties.Find("Account Manager").Value;
                    post.UserProperties.Find("Team").Value = item.UserProperties.Find("Team").Value;
                    this.TopMost = false;
                    // Reuses the post-item COM wrapper from the note handler. After Display
                    // returns, the local references are set to null.
                    dynamic safepostitem = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.SafePostItem");
                    safepostitem.Item = post;
                    safepostitem.Display();
                    safepostitem = null;
                    post = null;
                }
                else
                {
                    MessageBox.Show("Please Select One Contact.", "SalesOutlook", MessageBoxButtons.OK);
                }
            }
            catch (NullReferenceException)
            {
            }
        }
        #endregion
    }
}
