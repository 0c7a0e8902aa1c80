/*
 * Event handlers on the main CRM form that tie its grids, links and charts to a running Outlook
 * instance. Clicking a calendar or task row, or double-clicking an opportunity row, reads the
 * Outlook EntryID stored in a hidden grid column and asks the Outlook session for that item so it
 * can be displayed. The handlers share the form's olapp, HostFolder, FolderID and StoreID fields,
 * and each item-opening handler calls CheckOutlook before it touches olapp. Two links open new
 * Outlook explorer windows on the default Calendar and Tasks folders. Two combo boxes turn a
 * chart-type name into a SeriesChartType for the first series of chart2 or chart3. A background
 * worker loads the grids and then the weather off the UI thread, and two hover handlers set up a
 * shared tooltip.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq.Expressions;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using MetroFramework.Forms;
using Microsoft.Office.Interop.Outlook;
using Application = Microsoft.Office.Interop.Outlook.Application;
using Exception = System.Exception;
using Thread = System.Threading.Thread;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
		#region Add Info to Outlook
/// <summary>
/// Opens the Outlook appointment behind the selected calendar row. The item is chosen from
/// SelectedRows, not from e.RowIndex, so the selection must already contain the clicked row.
/// </summary>
private void CalendarGrid_CellContentClick_3(object sender, DataGridViewCellEventArgs e)
        {
            CheckOutlook();
            // Clearing TopMost lets the Outlook inspector window opened below come in front of
            // this form instead of staying behind it.
            TopMost = false;
            TopLevel = true;
            // RowIndex is -1 when the header row is clicked, so header clicks open nothing.
            if (e.RowIndex > -1)
            {
                try
                {
                    String EntryID;
                    // Only a single selected row opens an item; with zero or several rows selected
                    // the click does nothing.
                    if (CalendarGrid.SelectedRows.Count == 1)
                    {
                        // If the ApptEntryID cell is empty, Value is null and ToString throws a
                        // NullReferenceException, which the outer catch ignores.
                        EntryID = CalendarGrid.SelectedRows[0].Cells["ApptEntryID"].Value.ToString();
                        // Get Item by EntryID
                        AppointmentItem oItem;
                        try
                        {
                            // Without a store ID, GetItemFromID searches the default store. If the
                            // ID is not found, or the item is not an AppointmentItem and the cast
                            // throws, the empty catch swallows the error and nothing is shown.
                            oItem = (AppointmentItem)olapp.Session.GetItemFromID(EntryID);
                            oItem.Display();
                        }
                        catch
                        {
                        }
                    }
                }
                catch (NullReferenceException nullException)
                {
                }
            }
        }
        /// <summary>
        /// Task counterpart of the calendar handler. Here TopMost is cleared only for data rows,
        /// and TopLevel is not changed.
        /// </summary>
        private void TaskGrid_CellContentClick_3(object sender, DataGridViewCellEventArgs e)
        {
            CheckOutlook();
            if (e.RowIndex > -1)
            {
                TopMost = false;
                try
                {
                    String EntryID;
                    if (TaskGrid.SelectedRows.Count == 1)
                    {
                        // The TaskEntryID column holds the Outlook EntryID; an empty cell ends in
                        // the ignored NullReferenceException below.
                        EntryID = TaskGrid.SelectedRows[0].Cells["TaskEntryID"].Value.ToString();
                        TaskItem oItem;
                        try
                        {
                            // A lookup failure or a non-task item makes the cast or the call
                            // throw; the empty catch drops it, so no window opens.
                            oItem = (TaskItem)olapp.Session.GetItemFromID(EntryID);
                            oItem.Display();
                        }
                        catch
                        {
                        }
                    }
                }
                catch (NullReferenceException nullException)
                {
                }
            }
        }
#endregion

#region Refresh and Settings
private void metroLink1_Click_2(object sender, System.EventArgs e)
{
	// The `as` cast yields null if the default calendar is not a Folder. Explorers.Add creates a
	// new explorer window on the folder, so every click opens another window instead of reusing
	// one.
	Folder calendar = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar) as Folder;
	var exp = olapp.Explorers;
	Explorer act_exp;
	act_exp = exp.Add(calendar, OlFolderDisplayMode.olFolderDisplayNormal);
	act_exp.Display();
}
private void metroLink2_Click_3(object sender, System.EventArgs e)
{
	// Same as the calendar link, but for the default Tasks folder.
	Folder Tasks = olapp.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks) as Folder;
	var exp = olapp.Explorers;
	Explorer act_exp;
	act_exp = exp.Add(Tasks, OlFolderDisplayMode.olFolderDisplayNormal);
	act_exp.Display();
}
#endregion

#region Charting Stuff
     
        /// <summary>
        /// Copies the type name chosen in Chart3Graph onto chart3's first series. String switch
        /// cases match exactly and are case-sensitive; text that matches no case leaves the current
        /// chart type as it is. For example, "StackedBar100" draws bars stacked to fill 100
        /// percent. Series[0] throws if chart3 has no series.
        /// </summary>
        private void comboBox5_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (Chart3Graph.Text)
            {
                case "Point":
                    chart3.Series[0].ChartType = SeriesChartType.Point;
                    break;
                case "FastPoint":
                    chart3.Series[0].ChartType = SeriesChartType.FastPoint;
                    break;
                case "Bubble":
                    chart3.Series[0].ChartType = SeriesChartType.Bubble;
                    break;
                case "Line":
                    chart3.Series[0].ChartType = SeriesChartType.Line;
                    break;
                case "Spline":
                    chart3.Series[0].ChartType = SeriesChartType.Spline;
                    break;
                case "StepLine":
                    chart3.Series[0].ChartType = SeriesChartType.StepLine;
                    break;
                case "FastLine":
                    chart3.Series[0].ChartType = SeriesChartType.FastLine;
                    break;
                case "Bar":
                    chart3.Series[0].ChartType = SeriesChartType.Bar;
                    break;
                case "StackedBar":
                    chart3.Series[0].ChartType = SeriesChartType.StackedBar;
                    break;
                case "StackedBar100":
                    chart3.Series[0].ChartType = SeriesChartType.StackedBar100;
                    break;
                case "Column":
                    chart3.Series[0].ChartType = SeriesChartType.Column;
                    break;
                case "StackedColumn":
                    chart3.Series[0].ChartType = SeriesChartType.StackedColumn;
                    break;
                case "StackedColumn100":
                    chart3.Series[0].ChartType = SeriesChartType.StackedColumn100;
                    break;
                case "Area":
                    chart3.Series[0].ChartType = SeriesChartType.Area;
                    break;
                case "SplineArea":
                    chart3.Series[0].ChartType = SeriesChartType.SplineArea;
                    break;
                case "StackedArea":
                    chart3.Series[0].ChartType = SeriesChartType.StackedArea;
                    break;
                case "StackedArea100":
                    chart3.Series[0].ChartType = SeriesChartType.StackedArea100;
                    break;
                case "Pie":
                    chart3.Series[0].ChartType = SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    chart3.Series[0].ChartType = SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    chart3.Series[0].ChartType = SeriesChartType.Stock;
                    break;
                case "Candelstick":
                    chart3.Series[0].ChartType = SeriesChartType.Candlestick;
                    break;
                case "Range":
                    chart3.Series[0].ChartType = SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    chart3.Series[0].ChartType = SeriesChartType.RangeColumn;
                    break;
                case "Radar":
                    chart3.Series[0].ChartType = SeriesChartType.Radar;
                    break;
                case "Polar":
                    chart3.Series[0].ChartType = SeriesChartType.Polar;
                    break;
                case "ErrorBar":
                    chart3.Series[0].ChartType = SeriesChartType.ErrorBar;
                    break;
                case "BoxPlot":
                    chart3.Series[0].ChartType = SeriesChartType.BoxPlot;
                    break;
                case "Renko":
                    chart3.Series[0].ChartType = SeriesChartType.Renko;
                    break;
                case "ThreeLineBreak":
                    chart3.Series[0].ChartType = SeriesChartType.ThreeLineBreak;
                    break;
                case "Kagi":
                    chart3.Series[0].ChartType = SeriesChartType.Kagi;
                    break;
                case "PointAndFigure":
                    chart3.Series[0].ChartType = SeriesChartType.PointAndFigure;
                    break;
                case "Funnel":
                    chart3.Series[0].ChartType = SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    chart3.Series[0].ChartType = SeriesChartType.Pyramid;
                    break;
            }
       
    }
#endregion
		
		#region Multithreading stuff

        /// <summary>
        /// DoWork runs on a thread-pool thread, so LoadGrids and then getweather run in that order
        /// off the UI thread. The sender is the BackgroundWorker that raised the event.
        /// </summary>
        private void backgroundWorker1_DoWork_2(object sender, DoWorkEventArgs e)
        {
            var worker = (BackgroundWorker) sender;
			LoadGrids();
			getweather();
        }

#endregion

#region Chart Events
/// <summary>
/// Empty, so clicking chart2 has no effect.
/// </summary>
private void chart2_Click(object sender, System.EventArgs e)
        {

        }
#endregion

#region Charting Stuff
/// <summary>
/// Same name-to-type mapping as the chart3 combo, applied to chart2's first series from
/// Chart2Graph. Both lists must be edited together if a chart type is added, or the two combos will
/// accept different names.
/// </summary>
private void comboBox4_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (Chart2Graph.Text)
            {
                case "Point":
                    chart2.Series[0].ChartType = SeriesChartType.Point;
                    break;
                case "FastPoint":
                    chart2.Series[0].ChartType = SeriesChartType.FastPoint;
                    break;
                case "Bubble":
                    chart2.Series[0].ChartType = SeriesChartType.Bubble;
                    break;
                case "Line":
                    chart2.Series[0].ChartType = SeriesChartType.Line;
                    break;
                case "Spline":
                    chart2.Series[0].ChartType = SeriesChartType.Spline;
                    break;
                case "StepLine":
                    chart2.Series[0].ChartType = SeriesChartType.StepLine;
                    break;
                case "FastLine":
                    chart2.Series[0].ChartType = SeriesChartType.FastLine;
                    break;
                case "Bar":
                    chart2.Series[0].ChartType = SeriesChartType.Bar;
                    break;
                case "StackedBar":
                    chart2.Series[0].ChartType = SeriesChartType.StackedBar;
                    break;
                case "StackedBar100":
                    chart2.Series[0].ChartType = SeriesChartType.StackedBar100;
                    break;
                case "Column":
                    chart2.Series[0].ChartType = SeriesChartType.Column;
                    break;
                case "StackedColumn":
                    chart2.Series[0].ChartType = SeriesChartType.StackedColumn;
                    break;
                case "StackedColumn100":
                    chart2.Series[0].ChartType = SeriesChartType.StackedColumn100;
                    break;
                case "Area":
                    chart2.Series[0].ChartType = SeriesChartType.Area;
                    break;
                case "SplineArea":
                    chart2.Series[0].ChartType = SeriesChartType.SplineArea;
                    break;
                case "StackedArea":
                    chart2.Series[0].ChartType = SeriesChartType.StackedArea;
                    break;
                case "StackedArea100":
                    chart2.Series[0].ChartType = SeriesChartType.StackedArea100;
                    break;
                case "Pie":
                    chart2.Series[0].ChartType = SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    chart2.Series[0].ChartType = SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    chart2.Series[0].ChartType = SeriesChartType.Stock;
                    break;
                case "Candelstick":
                    chart2.Series[0].ChartType = SeriesChartType.Candlestick;
                    break;
                case "Range":
                    chart2.Series[0].ChartType = SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    chart2.Series[0].ChartType = SeriesChartType.RangeColumn;
                    break;
                case "Radar":
                    chart2.Series[0].ChartType = SeriesChartType.Radar;
                    break;
                case "Polar":
                    chart2.Series[0].ChartType = SeriesChartType.Polar;
                    break;
                case "ErrorBar":
                    chart2.Series[0].ChartType = SeriesChartType.ErrorBar;
                    break;
                case "BoxPlot":
                    chart2.Series[0].ChartType = SeriesChartType.BoxPlot;
                    break;
                case "Renko":
                    chart2.Series[0].ChartType = SeriesChartType.Renko;
                    break;
                case "ThreeLineBreak":
                    chart2.Series[0].ChartType = SeriesChartType.ThreeLineBreak;
                    break;
                case "Kagi":
                    chart2.Series[0].ChartType = SeriesChartType.Kagi;
                    break;
                case "PointAndFigure":
                    chart2.Series[0].ChartType = SeriesChartType.PointAndFigure;
                    break;
                case "Funnel":
                    chart2.Series[0].ChartType = SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    chart2.Series[0].ChartType = SeriesChartType.Pyramid;
                    break;
            }
        }

        /// <summary>
        /// Empty paint handler; the panel paints with default behaviour only.
        /// </summary>
        private void tableLayoutPanel2_Paint(object sender, PaintEventArgs e)
        {

        }
		#endregion
		#region Tooltips for Settings & Refresh

        /// <summary>
        /// Each hover sets up the shared toolTip1 again and attaches the Settings text. These delay
        /// values apply to every control that uses toolTip1, because they are properties of the
        /// tooltip, not of the control.
        /// </summary>
        private void Settings_MouseHover(object sender, EventArgs e)
        {
            // Whatever the earlier value, IsBalloon ends up true after the second assignment.
            toolTip1.IsBalloon = !toolTip1.IsBalloon;
            toolTip1.IsBalloon = true;
            // The tip stays 5000 ms (5 s), appears 1000 ms after the pointer rests, and takes 500
            // ms to reappear when the pointer moves to another control.
            toolTip1.AutoPopDelay = 5000;
            toolTip1.InitialDelay = 1000;
            toolTip1.ReshowDelay = 500;
            // ShowAlways shows the tip even when this form is not the active window.
            toolTip1.ShowAlways = true;
            toolTip1.SetToolTip(Settings, "Click here set Default settings");
        }

        /// <summary>
        /// Same tooltip setup as Settings; only the text and the target control differ.
        /// </summary>
        private void Refresh_MouseHover(object sender, EventArgs e)
        {
            toolTip1.IsBalloon = !toolTip1.IsBalloon;
            toolTip1.IsBalloon = true;
            toolTip1.AutoPopDelay = 5000;
            toolTip1.InitialDelay = 1000;
            toolTip1.ReshowDelay = 500;
            toolTip1.ShowAlways = true;
            toolTip1.SetToolTip(Refresh, "Click here to Refresh All Items in the Tabs.");
        }
		#endregion
		#region ShowLeadinOutlook(Opportunity gid double click)
        /// <summary>
        /// Opens the selected opportunity in Outlook through a wrapper object. The cursor shows
        /// AppStarting while this runs and is set to Hand at the end, whatever it was before.
        /// </summary>
        private void OpportunityGrid_DoubleClick(object sender, EventArgs e)
        {
            CheckOutlook();
            TopMost = false;
            Tabs.Cursor = Cursors.AppStarting;
            try
            {
                // Reading the item count works as a probe of the Outlook connection. If HostFolder
                // is null or the COM call fails, the catch starts Outlook again and reopens the
                // host folder.
                int amount = HostFolder.Parent.Items.Count;
            }
            catch
            {
                // CreateObject finds Outlook by ProgID and replaces olapp with a new Application
                // object.
                olapp =
                    (Application)
                        Microsoft.VisualBasic.Interaction.CreateObject("Outlook.Application");
                // The folder is found again from the stored FolderID and StoreID; the `as` cast
                // leaves HostFolder null if the result is not a Folder.
                HostFolder = olapp.Session.GetFolderFromID(FolderID, StoreID) as Folder;
            }

            try
            {
                TopMost = false;
                string EntryID;
                if (OpportunityGrid.SelectedRows.Count == 1)
                {
                    // An empty EntryID cell makes ToString throw a NullReferenceException, which
                    // the outer catch handles by closing the form.
                    EntryID = OpportunityGrid.SelectedRows[0].Cells["EntryID"].Value.ToString();
                    try
                    {
                        TopMost = false;
                        PostItem prospectingItem;
                        // Passing StoreID limits the lookup to the same store as the host folder.
                        // A non-post item makes the cast throw, and the inner catch swallows it.
                        prospectingItem = (PostItem)olapp.Session.GetItemFromID(EntryID, StoreID);
                        // The wrapper type is found by ProgID at run time. If it is not
                        // registered, CreateObject throws, and the inner catch
                        // drops it silently.
                        // dynamic binds Item and Display at run time, so no compile-time interface
                        // for the wrapper is needed. A missing member fails only when it is
                        // called.
                        dynamic opportunityData = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookZENRILIA.SafePostItem");
                        opportunityData.Item = prospectingItem;
                        opportunityData.Display();
                        // Setting both locals to null drops this method's references early; the
                        // COM objects are freed only when the runtime collects their wrappers.
                        opportunityData = null;
                        prospectingItem = null;
                    }
                    catch
                    {
                    }
                }
            }
            catch (NullReferenceException nullException)
            {
                // A NullReferenceException here closes this form rather than leaving it open.
                this.Close();
            }
            // Reached after the inner catch or the NullReferenceException catch; an exception of
            // any other type from the outer block skips this line and leaves the AppStarting
            // cursor in place.
            Tabs.Cursor = Cursors.Hand;
        }
		#endregion

        #region Grid Double Click Handlers

        /// <summary>
        /// The three cell double-click handlers have empty bodies, so they do nothing on their own;
        /// the opportunity item is opened by OpportunityGrid_DoubleClick above.
        /// </summary>
        private void OpportunityGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
        }
        private void LeadGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
        }
        private void ContactGrid_CellContentDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
        }
        #endregion
    }
}
