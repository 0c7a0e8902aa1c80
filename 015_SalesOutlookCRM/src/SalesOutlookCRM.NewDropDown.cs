/*
 * Creates a new Outlook sales item (opportunity, lead, contact, account or customer service post)
 * when an entry is picked from the NewButton dropdown, prefilling it from whichever record is
 * selected on the current tab. The handler first reads the store and folder IDs from the registry
 * and resolves the shared HostFolder field through the olapp session. It then copies account and
 * contact details from the one selected grid row's Outlook item into local strings. Finally it
 * adds an item of the chosen custom message class to the matching folder, writes those strings
 * into it, and opens it with Display.
 */
using System;
using System.Data;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using System.IO;
using Microsoft.Win32;
using MetroFramework;
using MetroFramework.Forms;
using System.Diagnostics.Eventing.Reader;
using SearchOption = System.IO.SearchOption;


namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Runs on each change of the dropdown's selection. The tab decides where details come from
        /// and the dropdown text decides what gets created, so any pairing is possible: a Contact
        /// created from the Opportunity tab takes the opportunity's account name and address info.
        /// </summary>
        void metroComboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clears TopMost so the Outlook windows opened below can come in front of this form.
            TopMost = false;
            try
            {
                // OpenSubKey returns null when the key is absent, and GetValue returns null for a
                // missing value, so either case throws on the next lines and ends in the outer
                // catch, which closes the form.
                RegistryKey rk = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook");
          
                string folderid = rk.GetValue("AccountProfileFolderID").ToString();
                string storeid = rk.GetValue("SalesOutlookStoreID").ToString();


                // The as cast leaves HostFolder null if the ID does not resolve to a Folder; the
                // first use of it in the second switch then throws and closes the form.
                HostFolder = olapp.Session.GetFolderFromID(folderid, storeid) as Microsoft.Office.Interop.Outlook.Folder;
            
                // Every field starts empty, so a tab with no single selected row, or a tab other
                // than 1, 3 or 4, still creates the item, just with blank fields.
                string AccountName = "";
                string AccountID = "";
                string ContactName = "";
                string ContactID = "";
                string Alignment = "";
                string AccountManager = "";
                string Team = "";
                string StreetAddress = "";
                string CityAddress = "";
                string StateAddress = "";
                string PostalcodeAddress = "";
                string PhoneNumber = "";

                // Tab 1 reads the opportunity grid, tab 3 the contact grid and tab 4 the account
                // grid; each requires exactly one selected row.
                switch (Tabs.SelectedIndex)
                {
                    case 1:
                        //Opportunity
                        if (OpportunityGrid.SelectedRows.Count == 1)
                        {
                      
                          
                            // The grid's EntryID column holds the Outlook entry ID used to fetch
                            // the full item from the SalesOutlook store.
                            string OpportunityEntryID = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();

                            // The inner catch swallows any read failure and keeps whatever was
                            // already assigned. For example, if "Contact Name" is not defined on
                            // the item, Find returns null and the Value access throws, leaving
                            // AccountName and AccountID set and the rest empty.
                            try
                            {
                                Microsoft.Office.Interop.Outlook.PostItem OpportunityItem = olapp.Session.GetItemFromID(OpportunityEntryID, storeid) as Microsoft.Office.Interop.Outlook.PostItem;

                    

                                // Opportunity posts carry the address in the *AddressInfo user
                                // properties and no phone, so PhoneNumber stays empty for this
                                // tab.
                                AccountName = OpportunityItem.UserProperties.Find("Account Name").Value;
                                AccountID = OpportunityItem.UserProperties.Find("AccountID").Value;
                                ContactName = OpportunityItem.UserProperties.Find("Contact Name").Value;
                                ContactID = OpportunityItem.UserProperties.Find("ContactID").Value;
                                Alignment = OpportunityItem.UserProperties.Find("Alignment").Value;
                                AccountManager = OpportunityItem.UserProperties.Find("Account Manager").Value;
                                Team = OpportunityItem.UserProperties.Find("Team").Value;
                                StreetAddress = OpportunityItem.UserProperties.Find("StreetAddressInfo").Value;
                                CityAddress = OpportunityItem.UserProperties.Find("CityAddressInfo").Value;
                                StateAddress = OpportunityItem.UserProperties.Find("StateAddressInfo").Value;
                                PostalcodeAddress = OpportunityItem.UserProperties.Find("ZipAddressInfo").Value;


                                OpportunityItem = null;

                            }
                            catch
                            {

                            }
                        }


                        break;
                    case 3:
                        //Contact
                        if (ContactGrid.SelectedRows.Count == 1)
                        {
                   
                            string ContactEntryID = ContactGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            try
                            {
                                // If the entry is not a ContactItem, the cast yields null and the
                                // first property access drops into the inner catch with every
                                // field still empty.
                                ContactItem ContactItem = olapp.Session.GetItemFromID(ContactEntryID, storeid) as ContactItem;

                     

                                // Contacts take the account name, full name, address and phone
                                // from built-in ContactItem fields; only the IDs, Alignment,
                                // Account Manager and Team come from user properties.
                                AccountName = ContactItem.CompanyName;
                                AccountID = ContactItem.UserProperties.Find("AccountID").Value;
                                Alignment = ContactItem.UserProperties.Find("Alignment").Value;
                                AccountManager = ContactItem.UserProperties.Find("Account Manager").Value;
                                Team = ContactItem.UserProperties.Find("Team").Value;
                                ContactName = ContactItem.FullName;
                                ContactID = ContactItem.UserProperties.Find("ContactID").Value;
                                StreetAddress = ContactItem.BusinessAddressStreet;
                                CityAddress = ContactItem.BusinessAddressCity;
                                StateAddress = ContactItem.BusinessAddressState;
                                PostalcodeAddress = ContactItem.BusinessAddressPostalCode;
                                PhoneNumber = ContactItem.BusinessTelephoneNumber;

                          

                                ContactItem = null;

                            }
                            catch
                            {

                            }
                        }


                        break;
                    case 4:
                        //Account
                        if (AccountGrid.SelectedRows.Count == 1)
                        {

                            string AccountEntryID = AccountGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                            try
                            {
                                Microsoft.Office.Interop.Outlook.PostItem AccountItem = olapp.Session.GetItemFromID(AccountEntryID, storeid) as Microsoft.Office.Interop.Outlook.PostItem;

                            
                                // Account posts keep the address and phone in their own Account*
                                // user properties, which map onto the same local fields the
                                // contact tab fills. ContactName and ContactID stay empty.
                                AccountName = AccountItem.UserProperties.Find("Account Name").Value;
                                AccountID = AccountItem.UserProperties.Find("AccountID").Value;
                                Alignment = AccountItem.UserProperties.Find("Alignment").Value;
                                AccountManager = AccountItem.UserProperties.Find("Account Manager").Value;
                                Team = AccountItem.UserProperties.Find("Team").Value;
                                StreetAddress = AccountItem.UserProperties.Find("AccountAddress1").Value;
                                CityAddress = AccountItem.UserProperties.Find("AccountCity").Value;
                                StateAddress = AccountItem.UserProperties.Find("AccountState").Value;
                                PostalcodeAddress = AccountItem.UserProperties.Find("Accountzip").Value;
                                PhoneNumber = AccountItem.UserProperties.Find("AccountPhone").Value;


                                AccountItem = null;

                            }
                            catch
                            {

                            }
                        }


                        break;
                }

             

                // Matches the dropdown's current text exactly; text matching no case creates
                // nothing but still reaches the reset at the end.
                switch (NewButton.Text)
                {
                    case "Opportunity":
                        //Create post
                       
                        Folder PostFolder = HostFolder.Folders["Opportunities"] as Folder;

                        // Items.Add with a message class creates an item of that custom form. Find
                        // returns the user property only if the form defines it; a missing one
                        // throws into the outer catch and closes this form.
                        Microsoft.Office.Interop.Outlook.PostItem NewOpp = PostFolder.Items.Add("IPM.Post.Opportunity");
                        NewOpp.UserProperties.Find("Account Name").Value = AccountName;
                        NewOpp.UserProperties.Find("AccountID").Value = AccountID;
                        NewOpp.UserProperties.Find("Contact Name").Value = ContactName;
                        NewOpp.UserProperties.Find("ContactID").Value = ContactID;
                        NewOpp.UserProperties.Find("Alignment").Value = Alignment;
                        NewOpp.UserProperties.Find("Account Manager").Value = AccountManager;
                        NewOpp.UserProperties.Find("Team").Value = Team;

                        NewOpp.Display();
                        NewOpp.Display();

                        PostFolder = null;

                        break;
                    case "Lead":
                        //Create contact
     


                        Folder LeadsFolder = HostFolder.Parent.Folders["Leads"] as Folder;

                        // Leads live in a sibling of HostFolder (under its Parent), not a
                        // subfolder, and nothing is copied into a new lead.
                        ContactItem NewLead = LeadsFolder.Items.Add("IPM.Contact.Lead");


                        NewLead.Display();
                        NewLead.Display();

                        LeadsFolder = null;

                        break;
                    case "Contact":
                        //Create contact

                      

                      Folder ContactFolder = HostFolder.Folders["Account Contacts"] as Folder;

                        // Of all the item types, only a new contact receives the address and
                        // phone, and the account name is written both to the user property and to
                        // CompanyName.
                        ContactItem NewContact1 = ContactFolder.Items.Add("IPM.Contact.Account Contact");
                        NewContact1.UserProperties.Find("Account Name").Value = AccountName;
                        NewContact1.CompanyName = AccountName;
                        NewContact1.UserProperties.Find("AccountID").Value = AccountID;
                        NewContact1.UserProperties.Find("Alignment").Value = Alignment;
                        NewContact1.UserProperties.Find("Account Manager").Value = AccountManager;
                        NewContact1.UserProperties.Find("Team").Value = Team;
                        NewContact1.BusinessAddressStreet = StreetAddress;
                        NewContact1.BusinessAddressCity = CityAddress;
                        NewContact1.BusinessAddressState = StateAddress;
                        NewContact1.BusinessAddressPostalCode = PostalcodeAddress;
                        NewContact1.BusinessTelephoneNumber = PhoneNumber;

                        // Only the first contact opened in this session takes this path, because
                        // FirstOpen is cleared here. The form is minimized after the contact is
                        // displayed and then restored: a form that was maximized goes through
                        // Normal back to Maximized, while any other prior state, even Minimized,
                        // ends as Normal.
                        if (FirstOpen)
                        {
                            FirstOpen = false;
                            System.Windows.Forms.FormWindowState winState = WindowState;
                            NewContact1.Display();
                            WindowState = FormWindowState.Minimized;
                            switch (winState)
                            {
                                case FormWindowState.Maximized:
                                    WindowState = FormWindowState.Normal;
                                    WindowState = FormWindowState.Maximized;
                                    break;
                                default:
                                    WindowState = FormWindowState.Normal;
                                    break;
                            }
                        }
                        else
                        {
                            NewContact1.Display();
                        }
                     

                        break;
                    case "Account":
                        //Create post

                        Microsoft.Office.Interop.Outlook.PostItem NewAccount = HostFolder.Items.Add("IPM.Post.SalesOutlook_2000") as Microsoft.Office.Interop.Outlook.PostItem;

                        // New accounts go straight into HostFolder itself rather than a subfolder,
                        // and no fields are prefilled.
                        NewAccount.Display();
                        NewAccount.Display();

                        break;
                    case "Customer Service":
                        //Create Customer Service Post
                        Folder CSFolder = HostFolder.Folders["Customer Service"] as Folder;

                        // Customer service posts get the same seven fields as an opportunity, with
                        // no address or phone.
                        Microsoft.Office.Interop.Outlook.PostItem NewCSPost = CSFolder.Items.Add("IPM.Post.CustomerService");
                        NewCSPost.UserProperties.Find("Account Name").Value = AccountName;
                        NewCSPost.UserProperties.Find("AccountID").Value = AccountID;
                        NewCSPost.UserProperties.Find("Contact Name").Value = ContactName;
                        NewCSPost.UserProperties.Find("ContactID").Value = ContactID;
                        NewCSPost.UserProperties.Find("Alignment").Value = Alignment;
                        NewCSPost.UserProperties.Find("Account Manager").Value = AccountManager;
                        NewCSPost.UserProperties.Find("Team").Value = Team;

                        NewCSPost.Display();
                        NewCSPost.Display();

                        CSFolder = null;

                        break;
                }

            }
            catch
            {
                // Reached for any failure outside the inner catches, such as a missing registry
                // value, missing subfolder or undefined user property on the new item.
                this.Close();
            }

            // Clearing the selection lets the same entry be picked again; reselecting the index
            // that is already selected would not raise SelectedIndexChanged.
            NewButton.SelectedIndex = -1;
            NewButton.SelectedText = "";
        }
    }
}
