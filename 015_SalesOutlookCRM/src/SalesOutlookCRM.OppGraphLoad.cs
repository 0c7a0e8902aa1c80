/*
 * Reloads the data behind the three charts on the form and then applies each chart's title, colour
 * palette and chart type from string values stored under the current user's SalesOutlook registry
 * key. The work runs only while the shared UpdateChart flag is true. Each data load is tried in
 * turn, and a failure shows a message popup for five seconds and clears that flag. Chart 1's load
 * gates the loads of charts 2 and 3. The settings section after the loads is outside any try block
 * and runs for all three charts whatever happened during loading.
 */
using System;
using System.Data;
using System.Data.OleDb;
using MetroFramework;
using MetroFramework.Forms;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Microsoft.Win32;
using System.IO.Ports;
using System.Threading;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Function to show charts from database
        /// </summary>
        private void LoadOppGraph()
        {

            // The flag is only read here. When it is false the method returns without touching
            // data, titles, palettes or chart types, so the charts keep whatever they last showed.
            // Every catch block below sets it to false, so after one failed load nothing is
            // refreshed again until other code sets it back to true.
            if (UpdateChart) //Only update graphs if forced when an update has been made
            {
                // The single-argument OpenSubKey asks for read access only. The key is used only
                // in the settings section after all three loads, but it is opened first so that
                // section can run even when the loads fail.
                var openSubKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\\SalesOutlook");
                // This is a local that starts true on every call and is cleared only in chart 1's
                // catch block, so a chart 1 failure does not carry over into the next refresh.
                var chart1Loaded = true;
                try // Try to load chart 1 - Funnel
                {
                    // LoadCharts runs inside chart 1's try block. An exception from it is
                    // therefore reported as a chart 1 failure and also skips the fill and bind
                    // that follow.
                    LoadCharts();
                    // Fill runs the adapter's query and loads the rows into DataTable1 of
                    // dataSet11. It has to finish before DataBind so the chart reads the freshly
                    // loaded rows.
                    dataTable1TableAdapter.Fill(this.dataSet11.DataTable1);
                    // Because it follows Fill in the same try block, an exception from Fill means
                    // chart 1 is not rebound in this call.
                    chart1.DataBind();
                }
                catch (Exception ex) // Show popup with exception error if unsuccessful
                {
                    // A new popup is created for each failure and closed at the end of this block,
                    // so none of them is reused between charts or between calls.
                    var errorMessage = new ShowMessage();
                    // Controls[0] is used as the popup's text holder. The exception message is
                    // appended to a fixed prefix, so a failed fill shows 'Chart1 did not load '
                    // followed by the error text from the database provider.
                    errorMessage.Controls[0].Text = @"Chart1 did not load " + ex.Message;
                    errorMessage.Show();
                    // Refresh forces the popup to paint immediately. Without it the form may stay
                    // blank during the sleep below, because no window messages are processed while
                    // this thread waits.
                    errorMessage.Refresh();
                    // This holds the calling thread for 5000 ms, so the message stays visible for
                    // five seconds and the method does not return until then. A chart 1 failure
                    // costs five seconds. The worst case is ten seconds: chart 1 loads, and charts
                    // 2 and 3 both fail.
                    Thread.Sleep(5000);
                    errorMessage.Hide();
                    // Close follows Hide so the form object is released rather than left open but
                    // invisible.
                    errorMessage.Close();
                    // Clearing the shared flag stops later calls from reloading anything. The rest
                    // of this call still runs, including the title, palette and type settings
                    // below.
                    UpdateChart = false;
                    // Marking chart 1 as failed makes the guard below skip charts 2 and 3 in this
                    // call.
                    chart1Loaded = false;
                }
                // Inside this block each load has its own try. A chart 2 failure therefore does
                // not stop the chart 3 load; it only adds its own popup and clears the flag.
                if (chart1Loaded) // Charts 2 and 3 are skipped when chart 1 fails
                {
                    try // Try to load chart 2  - SP LC
                    {
                        // Chart 2 uses a separate adapter and data set (dataSet21), so its fill
                        // leaves the rows already bound to chart 1 untouched.
                        dataTable1TableAdapter2.Fill(this.dataSet21.DataTable1);
                        chart2.DataBind();
                    }
                    catch (Exception ex) // Show popup with exception error if unsuccessful
                    {
                        // This is the same five-second popup sequence as for chart 1, with its own
                        // prefix so the user can tell which chart failed.
                        var errorMessage = new ShowMessage();
                        errorMessage.Controls[0].Text = @"Chart2 did not load " + ex.Message;
                        errorMessage.Show();
                        errorMessage.Refresh();
                        Thread.Sleep(5000);
                        errorMessage.Hide();
                        errorMessage.Close();
                        // Clearing the flag here affects only later calls. This call still goes on
                        // to chart 3 and the settings section.
                        UpdateChart = false;
                    }
                    try // Try to load chart 3 - Percentage to close chart
                    {
                        // Chart 3 uses a third adapter and dataSet31, in the same fill-then-bind
                        // order as the other two charts.
                        dataTable1TableAdapter11.Fill(this.dataSet31.DataTable1);
                        chart3.DataBind();
                    }
                    catch (Exception ex) // Show popup with exception error if unsuccessful
                    {
                        var errorMessage = new ShowMessage();
                        errorMessage.Controls[0].Text = @"Chart3 did not load " + ex.Message;
                        errorMessage.Show();
                        errorMessage.Refresh();
                        Thread.Sleep(5000);
                        errorMessage.Hide();
                        errorMessage.Close();
                        // At this point, a failure in any of the three loads has left UpdateChart
                        // false. A run with no failures leaves it as it was on entry, which the
                        // guard above guarantees was true.
                        UpdateChart = false;
                    }
                }

                //Set Titles
                var chart1Title = openSubKey.GetValue("Chart1Title", "30 Day Forecast Funnel").ToString();
                // GetValue returns the stored value, or the default given in the call when the
                // name is absent, and ToString turns it into the title text. Titles[0] is a fixed
                // index, so each chart must already have at least one title.
                chart1.Titles[0].Text = chart1Title;
                var chart2Title = openSubKey.GetValue("Chart2Title", "Sales Performance").ToString();
                // Titles are set even when chart 2's load failed above, so a chart that could not
                // be filled still shows its configured heading.
                chart2.Titles[0].Text = chart2Title;
                var chart3Title = openSubKey.GetValue("Chart3Title", "30 Day Forecast % to Close").ToString();
                chart3.Titles[0].Text = chart3Title;


                //Set color schemes from chart 1 stored in registry
                var chart1Palette = openSubKey.GetValue("Chart1Palette", "BrightPastel").ToString();
                // Matching is exact and case-sensitive, and there is no default branch. A stored
                // name that matches no label, for example 'brightpastel', leaves the palette as it
                // was before this call. Only the first series of the chart is recoloured.
                switch (chart1Palette)
                {
                    case "BrightPastel":
                        chart1.Series[0].Palette = ChartColorPalette.BrightPastel;
                        break;
                    case "Berry":
                        chart1.Series[0].Palette = ChartColorPalette.Berry;
                        break;
                    case "Chocolate":
                        chart1.Series[0].Palette = ChartColorPalette.Chocolate;
                        break;
                    case "EarthTones":
                        chart1.Series[0].Palette = ChartColorPalette.EarthTones;
                        break;
                    case "Excel":
                        chart1.Series[0].Palette = ChartColorPalette.Excel;
                        break;
                    case "Fire":
                        chart1.Series[0].Palette = ChartColorPalette.Fire;
                        break;
                    // The label is spelled 'GrayScale' and maps to the enum member Grayscale, so
                    // the stored value must use the label's spelling to select it.
                    case "GrayScale":
                        chart1.Series[0].Palette = ChartColorPalette.Grayscale;
                        break;
                    case "Light":
                        chart1.Series[0].Palette = ChartColorPalette.Light;
                        break;
                    case "Pastel":
                        chart1.Series[0].Palette = ChartColorPalette.Pastel;
                        break;
                    case "SeaGreen":
                        chart1.Series[0].Palette = ChartColorPalette.SeaGreen;
                        break;
                    case "SemiTransparent":
                        chart1.Series[0].Palette = ChartColorPalette.SemiTransparent;
                        break;
                    case "Bright":
                        chart1.Series[0].Palette = ChartColorPalette.Bright;
                        break;
                }
                //Set color schemes from chart 2 stored in registry
                var chart2Palette = openSubKey.GetValue("Chart2Palette", "BrightPastel").ToString();
                // This switch uses the same twelve palette labels and the same default as chart 1
                // but reads Chart2Palette. Each chart keeps its own setting, so the three charts
                // can use different palettes.
                switch (chart2Palette)
                {
                    case "BrightPastel":
                        chart2.Series[0].Palette = ChartColorPalette.BrightPastel;
                        break;
                    case "Berry":
                        chart2.Series[0].Palette = ChartColorPalette.Berry;
                        break;
                    case "Chocolate":
                        chart2.Series[0].Palette = ChartColorPalette.Chocolate;
                        break;
                    case "EarthTones":
                        chart2.Series[0].Palette = ChartColorPalette.EarthTones;
                        break;
                    case "Excel":
                        chart2.Series[0].Palette = ChartColorPalette.Excel;
                        break;
                    case "Fire":
                        chart2.Series[0].Palette = ChartColorPalette.Fire;
                        break;
                    case "GrayScale":
                        chart2.Series[0].Palette = ChartColorPalette.Grayscale;
                        break;
                    case "Light":
                        chart2.Series[0].Palette = ChartColorPalette.Light;
                        break;
                    case "Pastel":
                        chart2.Series[0].Palette = ChartColorPalette.Pastel;
                        break;
                    case "SeaGreen":
                        chart2.Series[0].Palette = ChartColorPalette.SeaGreen;
                        break;
                    case "SemiTransparent":
                        chart2.Series[0].Palette = ChartColorPalette.SemiTransparent;
                        break;
                    case "Bright":
                        // Bright and BrightPastel are separate labels. Because matching is exact,
                        // a stored 'Bright' never selects BrightPastel, and vice versa.
                        chart2.Series[0].Palette = ChartColorPalette.Bright;
                        break;
                }
                //Set color schemes from chart 3 stored in registry
                var chart3Palette = openSubKey.GetValue("Chart3Palette", "BrightPastel").ToString();
                // Chart 3 uses the same twelve labels again. A stored value such as 'None' matches
                // nothing, so chart 3's first series keeps the palette it had before this call.
                switch (chart3Palette)
                {
                    case "BrightPastel":
                        chart3.Series[0].Palette = ChartColorPalette.BrightPastel;
                        break;
                    case "Berry":
                        chart3.Series[0].Palette = ChartColorPalette.Berry;
                        break;
                    case "Chocolate":
                        chart3.Series[0].Palette = ChartColorPalette.Chocolate;
                        break;
                    case "EarthTones":
                        chart3.Series[0].Palette = ChartColorPalette.EarthTones;
                        break;
                    case "Excel":
                        chart3.Series[0].Palette = ChartColorPalette.Excel;
                        break;
                    case "Fire":
                        chart3.Series[0].Palette = ChartColorPalette.Fire;
                        break;
                    case "GrayScale":
                        chart3.Series[0].Palette = ChartColorPalette.Grayscale;
                        break;
                    case "Light":
                        chart3.Series[0].Palette = ChartColorPalette.Light;
                        break;
                    case "Pastel":
                        chart3.Series[0].Palette = ChartColorPalette.Pastel;
                        break;
                    case "SeaGreen":
                        chart3.Series[0].Palette = ChartColorPalette.SeaGreen;
                        break;
                    case "SemiTransparent":
                        chart3.Series[0].Palette = ChartColorPalette.SemiTransparent;
                        break;
                    case "Bright":
                        chart3.Series[0].Palette = ChartColorPalette.Bright;
                        break;
                }
                //Set graph type for chart 1 from registry
                var chart1Type = openSubKey.GetValue("Chart1Type", "Funnel").ToString();
                // The default 'Funnel' applies only when Chart1Type is absent. This switch has 33
                // labels and, unlike the switches for charts 2 and 3, lacks SplineRange and
                // RangeBar. Storing either of those names for chart 1 leaves its type unchanged.
                switch (chart1Type)
                {
                    case "Point":
                        chart1.Series[0].ChartType = SeriesChartType.Point;
                        break;
                    case "FastPoint":
                        chart1.Series[0].ChartType = SeriesChartType.FastPoint;
                        break;
                    case "Bubble":
                        chart1.Series[0].ChartType = SeriesChartType.Bubble;
                        break;
                    case "Line":
                        chart1.Series[0].ChartType = SeriesChartType.Line;
                        break;
                    case "Spline":
                        chart1.Series[0].ChartType = SeriesChartType.Spline;
                        break;
                    case "StepLine":
                        chart1.Series[0].ChartType = SeriesChartType.StepLine;
                        break;
                    case "FastLine":
                        chart1.Series[0].ChartType = SeriesChartType.FastLine;
                        break;
                    case "Bar":
                        chart1.Series[0].ChartType = SeriesChartType.Bar;
                        break;
                    case "StackedBar":
                        chart1.Series[0].ChartType = SeriesChartType.StackedBar;
                        break;
                    case "StackedBar100":
                        chart1.Series[0].ChartType = SeriesChartType.StackedBar100;
                        break;
                    case "Column":
                        chart1.Series[0].ChartType = SeriesChartType.Column;
                        break;
                    case "StackedColumn":
                        chart1.Series[0].ChartType = SeriesChartType.StackedColumn;
                        break;
                    case "StackedColumn100":
                        chart1.Series[0].ChartType = SeriesChartType.StackedColumn100;
                        break;
                    case "Area":
                        chart1.Series[0].ChartType = SeriesChartType.Area;
                        break;
                    case "SplineArea":
                        chart1.Series[0].ChartType = SeriesChartType.SplineArea;
                        break;
                    case "StackedArea":
                        chart1.Series[0].ChartType = SeriesChartType.StackedArea;
                        break;
                    case "StackedArea100":
                        chart1.Series[0].ChartType = SeriesChartType.StackedArea100;
                        break;
                    case "Pie":
                        chart1.Series[0].ChartType = SeriesChartType.Pie;
                        break;
                    case "Doughnut":
                        chart1.Series[0].ChartType = SeriesChartType.Doughnut;
                        break;
                    case "Stock":
                        chart1.Series[0].ChartType = SeriesChartType.Stock;
                        break;
                    case "Candelstick":
                        chart1.Series[0].ChartType = SeriesChartType.Candlestick;
                        break;
                    case "Range":
                        chart1.Series[0].ChartType = SeriesChartType.Range;
                        break;
                    case "RangeColumn":
                        chart1.Series[0].ChartType = SeriesChartType.RangeColumn;
                        break;
                    case "Radar":
                        chart1.Series[0].ChartType = SeriesChartType.Radar;
                        break;
                    case "Polar":
                        chart1.Series[0].ChartType = SeriesChartType.Polar;
                        break;
                    case "ErrorBar":
                        chart1.Series[0].ChartType = SeriesChartType.ErrorBar;
                        break;
                    case "BoxPlot":
                        chart1.Series[0].ChartType = SeriesChartType.BoxPlot;
                        break;
                    case "Renko":
                        chart1.Series[0].ChartType = SeriesChartType.Renko;
                        break;
                    case "ThreeLineBreak":
                        chart1.Series[0].ChartType = SeriesChartType.ThreeLineBreak;
                        break;
                    case "Kagi":
                        chart1.Series[0].ChartType = SeriesChartType.Kagi;
                        break;
                    case "PointAndFigure":
                        chart1.Series[0].ChartType = SeriesChartType.PointAndFigure;
                        break;
                    // Funnel is chart 1's default type. Changing ChartType does not alter the
                    // points bound earlier; the same points are simply redrawn in the chosen type.
                    case "Funnel":
                        chart1.Series[0].ChartType = SeriesChartType.Funnel;
                        break;
                    case "Pyramid":
                        chart1.Series[0].ChartType = SeriesChartType.Pyramid;
                        break;
                }
                //Set graph type for chart 2 from registry
                var chart2Type = openSubKey.GetValue("Chart2Type", "StackedColumn").ToString();
                // The default 'StackedColumn' applies when Chart2Type is missing. This switch has
                // 35 labels: the 33 used for chart 1 plus SplineRange and RangeBar.
                switch (chart2Type)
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
                    // StackedColumn is chart 2's default type, so a user with no Chart2Type value
                    // stored gets this case.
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
                    // SplineRange and its neighbour RangeBar are accepted for charts 2 and 3 only.
                    case "SplineRange":
                        chart2.Series[0].ChartType = SeriesChartType.SplineRange;
                        break;
                    case "RangeBar":
                        chart2.Series[0].ChartType = SeriesChartType.RangeBar;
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
                //Set graph types for chart 3 from registry
                var chart3Type = openSubKey.GetValue("Chart3Type", "Pie").ToString();
                // The default 'Pie' applies when Chart3Type is missing. The labels are the same 35
                // as for chart 2, so any name valid for chart 2 also works here.
                switch (chart3Type)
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
                    // Pie is chart 3's default type, reached when no Chart3Type value is stored or
                    // when the stored value is exactly 'Pie'.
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
                    // As with chart 2, SplineRange and RangeBar are available here, although chart
                    // 1's switch does not offer them.
                    case "SplineRange":
                        chart3.Series[0].ChartType = SeriesChartType.SplineRange;
                        break;
                    case "RangeBar":
                        chart3.Series[0].ChartType = SeriesChartType.RangeBar;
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
                    // As in every switch in this method, a name that matches no label falls out of
                    // the switch with no change, so the chart keeps the type it had before the
                    // call. This is the last setting applied before the method returns.
                    case "Pyramid":
                        chart3.Series[0].ChartType = SeriesChartType.Pyramid;
                        break;
                }
            }
        }
    }
}
