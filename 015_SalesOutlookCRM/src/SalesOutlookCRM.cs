/*
 * Fills the CRM form's grids from Outlook. LoadGrids reads folder and store IDs from the per-user
 * registry and reconnects to Outlook if the cached HostFolder can no longer be reached. It builds
 * a DASL filter, picks a day window from the registry or the RecentItems selector, calls each Get*
 * loader inside its own try/catch, and then applies a saved cell border style to seven grids.
 * GetCalendar, GetMyCalendar and GetTasks fill CalendarGrid and TaskGrid from Outlook's default
 * Calendar and Tasks folders. olapp, HostFolder, FolderID, StoreID, MyDasl and masterKey are
 * shared fields that these methods reassign as they run.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Data.OleDb;
using WinForms = System.Windows.Forms;
using System.Runtime;
using Microsoft.Office.Interop.Outlook;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {
        /// <summary>
        /// Must run on the UI thread, because it writes to grid and selector controls directly and
        /// the loaders call Application.DoEvents.
        /// </summary>
        public void LoadGrids()
        {
            // OpenSubKey opens read-only and returns null when the key is absent, and GetValue
            // returns null for a missing name. This part sits outside any try, so the key and both
            // values must exist before LoadGrids is called.
            Microsoft.Win32.RegistryKey registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            FolderID = registryKey.GetValue("AccountProfileFolderID").ToString();
            StoreID = registryKey.GetValue("SalesOutlookStoreID").ToString();
            
                    // Probes the cached folder. Reading Parent.Items.Count throws when HostFolder
                    // is null or its COM object can no longer be used. In that case the catch
                    // starts an Outlook Application and opens the folder from the two registry
                    // IDs.
                    try
                    {
                        int g = HostFolder.Parent.Items.Count;
                    }
                    catch
                    {
                        olapp = new Microsoft.Office.Interop.Outlook.Application();
                        HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
                    }
                // CreateSubKey opens the key for writing and creates it if absent. UserName below
                // is read from this key, so it must be read before registryKey is switched to
                // SOFTWARE\SalesOutlook.
                registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
                // Reopens the folder whether or not the probe succeeded, so HostFolder always
                // matches the FolderID and StoreID just read.
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Microsoft.Office.Interop.Outlook.Folder;
            
            DateTime dateValue = DateTime.Now;

            // Sets the cutoff to exactly 30 days before now, time of day included, and the filter
            // below compares against it.
            _expiryDate = DateTime.Now - TimeSpan.FromDays(30);
            WhoAmI = registryKey.GetValue("UserName").ToString();
            // The filter keeps items last modified on or after the cutoff whose Team named
            // property contains the user name. Both values are embedded with culture-default
            // string formatting. Single quotes in the name are doubled so they stay inside the
            // quoted literal; for example, O'Neil becomes Like '%O''Neil%'.
            MyDasl = "@SQL=" + "\""
                      + "DAV:getlastmodified"
                      + "\""
                      + " >= '" + _expiryDate + "' AND "
                      + "\""
                      + "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Team"
                    + "\"" + " Like '%" + WhoAmI.Replace("'", "''") + "%'";

            // From here, registryKey points at the application's own key, which supplies
            // DashBoardDefault and CellBorderStyle.
            registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            Int16 myKeyValue = 30;
            string XMyDefault;
            try
            {
                // A missing value falls back to "30". An empty string skips conversion and leaves
                // 30. A non-numeric value, or one outside the Int16 range such as 40000, throws
                // and is reset to 30 by the catch.
                XMyDefault = Convert.ToString(registryKey.GetValue("DashBoardDefault", "30"));
                if (XMyDefault != "")
                {                    
                    myKeyValue = Convert.ToInt16(registryKey.GetValue("DashBoardDefault", "30"));
                }
            }
            catch 
            {
                myKeyValue = 30;
            }
            // On a refresh, the selector's text overrides the registry value. Text that matches
            // none of the five labels keeps whatever value the registry gave.
            if (IsRefresh == true)
            {
                switch (RecentItems.Text)
                {
                    case "Recent - 30 days":
                        myKeyValue = 30;
                        break;
                    case "Recent - 90 days":
                        myKeyValue = 90;
                        break;
                    case "One Year":
                        myKeyValue = 365;
                        break;
                    case "All My Items":
                        myKeyValue = 400;
                        break;
                    case "All Items":
                        myKeyValue = 0;
                        break;
                }
            }
            else
            {
                // On a first load, the selector is set to match the registry value instead. A
                // value outside the five known codes, such as 60, leaves the selector text
                // unchanged but is still passed to the loaders.
                string myY;
                try
                {
                    myY = myKeyValue.ToString();
                    switch (myY)
                    {
                        case "30":
                            RecentItems.Text = "Recent - 30 days";
                            break;
                        case "90":
                            RecentItems.Text = "Recent - 90 days";
                            break;
                        case "365":
                            RecentItems.Text = "One Year";
                            break;
                        case "400":
                            RecentItems.Text = "All My Items";
                            break;
                        case "0":
                            RecentItems.Text = "All Items";
                            break;
                    }
                }
                catch 
                {
                }
            }
            
            // Each loader gets its own try with an empty catch. If one throws, its grid keeps
            // whatever it held or had been partly filled with, and the next loader still runs.
            // Calendar, tasks and reports take no day window, while the other loaders receive
            // myKeyValue.
            try
            {
                GetCalendar(HostFolder);
            }
            catch
            {
            }
            try
            {
                GetTasks(HostFolder);
            }
            catch
            {
            }
            try
            {
                GetAccounts(HostFolder, myKeyValue);
            }
            catch
            { 
            }
            try
            {
                GetContacts(HostFolder, myKeyValue);
            }
            catch
            {
            }
            try
            {
                GetOpportunities(HostFolder, myKeyValue);
            }
            catch
            {
            }
            try
            {
                GetLeads(HostFolder, myKeyValue);
            }
            catch 
            {
            }
            try
            {
                GetCustomerService(HostFolder, myKeyValue);
            }
            catch
            {
            }
            try
            {
                GetActivities(HostFolder, myKeyValue);
            }
            catch
            {
            }
            try
            {
                GetDocuments(HostFolder, myKeyValue);
            }
            catch 
            { 
            }
            try
            {
                GetReports(HostFolder);
            }
            catch
            {
            }

            // registryKey still points at SOFTWARE\SalesOutlook here. A missing value becomes an
            // empty string via Convert.ToString and matches no case, so the grids keep their
            // current border style. CalendarGrid and TaskGrid are not touched by this switch.
            string XCellBorderStyle;
            XCellBorderStyle = Convert.ToString(registryKey.GetValue("CellBorderStyle"));
            try
            {
                switch (XCellBorderStyle)
                {
                    case "Single":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.Single;
                        break;
                    case "Raised":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.Raised;
                        break;
                    case "Sunken":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.Sunken;
                        break;
                    case "None":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.None;
                        break;
                    case "SingleVertical":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical;
                        break;
                    case "RaisedVertical":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedVertical;
                        break;
                    case "SunkenVertical":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenVertical;
                        break;
                    case "SingleHorizontal":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal;
                        break;
                    case "RaisedHorizontal":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.RaisedHorizontal;
                        break;
                    case "SunkenHorizontal":
                        AccountGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        ContactGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        OpportunityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        LeadGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        CustomerServiceGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        DocumentGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        ActivityGrid.CellBorderStyle = DataGridViewCellBorderStyle.SunkenHorizontal;
                        break;
                }
            }
            catch
            {
            }
        }
 
        /// <summary>
        /// Builds CalendarGrid from the default Calendar folder, not from HostFolder. Appointments
        /// are grouped under a bold header row for each weekday.
        /// </summary>
        private void GetCalendar(Folder HostFolder)
        {
            Microsoft.Win32.RegistryKey optionsKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            // Convert.ToString turns a missing registry value into an empty string, so these
            // assignments do not fail on absent values.
            FolderID = Convert.ToString(optionsKey.GetValue("AccountProfileFolderID"));
            StoreID = Convert.ToString(optionsKey.GetValue("SalesOutlookStoreID"));
            
            // Uses Outlook's %next7days% macro on the appointment start time. The result replaces
            // the shared MyDasl field.
            MyDasl = "@SQL=%next7days(" + "\"" + "urn:schemas:calendar:dtstart" + "\"" + ")%"
                ;
            Microsoft.Office.Interop.Outlook.Items MyItems = olapp.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar).Items;
            Microsoft.Office.Interop.Outlook.Items MySortedDocs;
            // IncludeRecurrences and the sort on [Start] must both be set before Restrict, so that
            // recurring appointments are expanded into individual occurrences in start order.
            MyItems.IncludeRecurrences = true;
            MyItems.Sort("[Start]", Type.Missing);
            CalendarGrid.Rows.Clear();
            MySortedDocs = MyItems.Restrict (MyDasl);
            // Lets the form process pending window messages between the Outlook query and the grid
            // fill.
            WinForms.Application.DoEvents();
            // Holds the abbreviated weekday name of the previous appointment, so the loop can tell
            // when a new day begins. It starts empty, so the first item always gets a header.
            string mylastday ="";
            masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            string mytheme = masterKey.GetValue("Theme", "Light").ToString();
            // Any theme value other than "Light" gets the dark colors. RowTemplate styles apply
            // only to rows created afterwards, which is why they are set after Rows.Clear and
            // before the loop adds rows.
            if (mytheme == "Light")
            {
                CalendarGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                CalendarGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue;
                CalendarGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                CalendarGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
            }
            else
            {
                CalendarGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White;
                CalendarGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Black;
                CalendarGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.Black;
                CalendarGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.White;
            }
            CalendarGrid.RowHeadersVisible = false;
            // Each enumerated item is cast to AppointmentItem. An item of another type throws,
            // ending the fill early, and the catch in LoadGrids absorbs the exception.
            foreach (Microsoft.Office.Interop.Outlook.AppointmentItem Item in MySortedDocs)
            {
                // Days are compared by weekday name only. For example, appointments on Mon 9:00,
                // Mon 11:00 and Tue 10:00 produce the rows Monday, 9:00, 11:00, Tuesday, 10:00.
                if (mylastday == Item.Start.ToString("ddd"))
                {
                    CalendarGrid.Rows.Add(Item.Start.ToShortTimeString () + "-" + Item.End.ToShortTimeString(), Item.Subject, Item.EntryID);
                }
                else
                {
                    // The "Today" label is chosen by matching the weekday, not the full date.
                    if (Item.Start.DayOfWeek == DateTime.Now.DayOfWeek)
                    {
                        CalendarGrid.Rows.Add("Today", "", "");
                    }
                    else
                    {
                        // The DayOfWeek value is shown by its enum name, such as Tuesday. The
                        // empty second and third cells mark this row as a header, with no subject
                        // or EntryID.
                        CalendarGrid.Rows.Add(Item.Start.DayOfWeek, "", "");
                    }
                    
                    try
                    {
                        // Styles the header row just added, which is the last row in the grid. The
                        // try keeps a styling failure from stopping the fill.
                        CalendarGrid.Rows[CalendarGrid.Rows.Count - 1].Cells[0].Style.Font = new System.Drawing.Font("Segoe UI", 9, System.Drawing.FontStyle.Bold);
                        CalendarGrid.Rows[CalendarGrid.Rows.Count - 1].Cells[0].Style.ForeColor = System.Drawing.Color.Peru;
                    }
                    catch
                    {
                    }
                    // Adds the first appointment of the new day under its header. Each appointment
                    // row holds a start-end time range, the subject, and the EntryID.
                    CalendarGrid.Rows.Add(Item.Start.ToShortTimeString() + "-" + Item.End.ToShortTimeString(), Item.Subject, Item.EntryID);
                  
                }
                // Records the weekday only after the row is added, so the next item is compared
                // against this one.
                mylastday = Item.Start.ToString("ddd");
            }
        }

        /// <summary>
        /// Lists only today's appointments from the default Calendar, in start order. It adds no
        /// day headers and sets no theme colors. It uses the same filter-before-restrict sequence
        /// as GetCalendar and also reassigns FolderID, StoreID and MyDasl.
        /// </summary>
        private void GetMyCalendar(Folder HostFolder, DateTime MyDate)
        {
            Microsoft.Win32.RegistryKey optionsKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook");
            FolderID = Convert.ToString(optionsKey.GetValue("AccountProfileFolderID"));
            StoreID = Convert.ToString(optionsKey.GetValue("SalesOutlookStoreID"));

            // Outlook's %today% macro on the start time replaces the seven-day window used by
            // GetCalendar.
            MyDasl = "@SQL=%today(" + "\"" + "urn:schemas:calendar:dtstart" + "\"" + ")%";
                ;
            Microsoft.Office.Interop.Outlook.Items MyItems = olapp.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar).Items;
            Microsoft.Office.Interop.Outlook.Items MySortedDocs;
            MyItems.IncludeRecurrences = true;
            MyItems.Sort("[Start]", Type.Missing);
            CalendarGrid.Rows.Clear();
            MySortedDocs = MyItems.Restrict(MyDasl);
            WinForms.Application.DoEvents();

            foreach (Microsoft.Office.Interop.Outlook.AppointmentItem Item in MySortedDocs)
            {

                CalendarGrid.Rows.Add(Item.Start.ToShortTimeString() + "-" + Item.End.ToShortTimeString(), Item.Subject, Item.EntryID);


            }
            // A second DoEvents lets the grid repaint once all rows are added.
            WinForms.Application.DoEvents();
        }
        /// <summary>
        /// Fills TaskGrid from the default Tasks folder, not from HostFolder.
        /// </summary>
        private void GetTasks(Folder HostFolder)
        {
            // Keeps tasks whose first named property is at or before the current time and whose
            // second named property equals 0. The current time is embedded with culture-default
            // formatting.
            MyDasl = "@SQL=" + "\"" + "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81050040"
               + "\""
               + " <= '" + System.DateTime.Now + "' And " + "\"" + "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b" + "\"" + "" + " = 0";

            Microsoft.Office.Interop.Outlook.Items MyItems = olapp.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderTasks).Items;
            // Restrict returns a new collection, and the descending sort on DueDate is applied to
            // that filtered collection, so tasks with the latest due dates are listed first.
            MyItems  = MyItems.Restrict(MyDasl); 

            MyItems.Sort("[DueDate]", true);
            // Theme colors follow the same rule as the calendar: any value other than "Light" gets
            // the dark scheme.
            masterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            string mytheme = masterKey.GetValue("Theme", "Light").ToString();
            if (mytheme == "Light")
            {
                TaskGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                TaskGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.LightSteelBlue;
                TaskGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White;
                TaskGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black;
                
            }
            else
            {
                TaskGrid.ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.White;
                TaskGrid.ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Black;
                TaskGrid.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.Black;
                TaskGrid.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.White;
               

            }
            TaskGrid.RowHeadersVisible = false;
            // Clears the grid after the template is set, so rows added below use the new colors
            // and repeated calls do not pile up rows.
            TaskGrid.Rows.Clear();

            // Each item is cast to TaskItem, and an item of another type ends the loop with an
            // exception.
            foreach (Microsoft.Office.Interop.Outlook.TaskItem Item in MyItems)
            {
                // Each row holds the short due date, the subject, and in the third cell the task's
                // EntryID.
                TaskGrid.Rows.Add(Item.DueDate.ToShortDateString(), Item.Subject, Item.EntryID);
            }
        }


    }
}
