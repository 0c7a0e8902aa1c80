/*
 * Applies per-user chart settings from the Windows registry to the form's three charts, chart1,
 * chart2 and chart3. One method opens the SalesOutlook key under the current user. It first probes
 * the bound data set inside a try block, and if that probe throws, it shows a timed message and
 * clears the UpdateChart field. It then reads a title, a palette name and a chart type name for
 * each chart, falling back to built-in defaults when a value is absent, and maps each name onto
 * the charting enums through string switches. Only the first title and first series of each chart
 * are touched, and names that match no case leave the chart's current setting in place.
 */
using System.Windows.Forms;
using System;

namespace SalesOutlookCRM
{
    /// <summary>
    /// This class handles to portions of the SalesOutlookCRM.cs regarding to the graphs
    /// </summary>
    public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
    {
        /// <summary>
        /// Reads nine registry values (three titles, three palettes, three chart types) and writes
        /// them onto the charts. It returns nothing and reports a failed probe only through the
        /// message form and the UpdateChart field. Each chart needs at least one entry in Titles
        /// and in Series, because index 0 is written without a check. The probe runs before any
        /// setting is read, and a failure there does not stop the settings below from being
        /// applied.
        /// </summary>
        private void RefreshOppGraph()
        {
            // OpenSubKey opens the key read-only and returns null when the key is absent. Every
            // GetValue below is called on this reference directly, so the key has to exist under
            // HKEY_CURRENT_USER before the method runs.
            Microsoft.Win32.RegistryKey DotNetCRM_RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"SOFTWARE\SalesOutlook");

            // Wrapping the probe turns a failure to reach the data set's view settings into a
            // visible message instead of letting the exception leave the method.
            try
            {
                // Only whether this expression throws matters here; the boolean result is not read
                // again. An unreachable data set or view manager is what sends control into the
                // catch block.
                bool b = dataSet11.DefaultViewManager.DataViewSettingCollectionString.Contains("Table");
            }
            catch (Exception ex)
            {
                // The message form is created for this error alone and is closed again before the
                // catch block ends.
                ShowMessage mess = new ShowMessage();
                // The text is written to the form's first child control, so ShowMessage must keep
                // the control it displays at index 0 of Controls. The exception message follows a
                // fixed prefix naming Chart1.
                mess.Controls[0].Text = "Chart1 did not load " + ex.Message;
                // Show displays the form without waiting for the user, so execution moves straight
                // on to Refresh and the sleep.
                mess.Show();
                // Refresh paints the form immediately. The sleep below keeps the calling thread
                // busy, so without this forced paint the message could stay blank while it is on
                // screen.
                mess.Refresh();
                // Blocks the calling thread for 5000 ms, which is how long the message stays
                // visible; nothing else on this thread runs or repaints during that time.
                System.Threading.Thread.Sleep(5000);
                // Once the five seconds have passed, Hide followed by Close takes the message off
                // screen and releases the form.
                mess.Hide();
                mess.Close();
                // Clearing UpdateChart is the only lasting trace of the failure; the method then
                // carries on to the registry reads below.
                UpdateChart = false;
            }

            // GetValue with a default returns the stored value if present and the given string
            // otherwise, so a profile with no Chart1Title value shows the default title. ToString
            // turns whatever value type is stored into text.
            string Title1 = DotNetCRM_RegKey.GetValue("Chart1Title", "30 Day Forecast Funnel").ToString();
            // Only the first title of the chart is replaced; any further titles keep their
            // existing text.
            this.chart1.Titles[0].Text = Title1;

            // Same pattern as chart1: a stored Chart2Title wins, otherwise the built-in default is
            // used.
            string Title2 = DotNetCRM_RegKey.GetValue("Chart2Title", "Sales Performance").ToString();
            this.chart2.Titles[0].Text = Title2;

            // Chart3's title follows the same read-with-default rule, using its own Chart3Title
            // value.
            string Title3 = DotNetCRM_RegKey.GetValue("Chart3Title", "30 Day Forecast % to Close").ToString();
            this.chart3.Titles[0].Text = Title3;

            // Palette names are stored as plain strings and translated through the switch below.
            // When Chart1Palette is missing, the default name BrightPastel is used.
            string Pal = DotNetCRM_RegKey.GetValue("Chart1Palette", "BrightPastel").ToString();
            // The string switch is case-sensitive and has no default branch. A value such as
            // "brightpastel" or an unknown name matches nothing, and the series keeps whatever
            // palette it already had.
            switch (Pal)
            {
                case "BrightPastel":
                    // Example: with no Chart1Palette value, GetValue returns "BrightPastel", this
                    // case runs, and the break skips the remaining labels.
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.BrightPastel;
                    break;
                case "Berry":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Berry;
                    break;
                case "Chocolate":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Chocolate;
                    break;
                case "EarthTones":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.EarthTones;
                    break;
                case "Excel":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Excel;
                    break;
                case "Fire":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Fire;
                    break;
                // The label is "GrayScale" with a capital S while the enum member is Grayscale, so
                // the registry value must use the spelling in this case label to be recognised.
                case "GrayScale":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Grayscale;
                    break;
                case "Light":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Light;
                    break;
                case "Pastel":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Pastel;
                    break;
                case "SeaGreen":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SeaGreen;
                    break;
                case "SemiTransparent":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SemiTransparent;
                    break;
                case "Bright":
                    this.chart1.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Bright;
                    break;

            }

            // Chart2 reads its own Chart2Palette value, with the same default and the same twelve
            // names as chart1, so each chart can carry a different palette.
            string Pal2 = DotNetCRM_RegKey.GetValue("Chart2Palette", "BrightPastel").ToString();
            // Only Series[0] is recoloured; any additional series on chart2 keep their own
            // palettes.
            switch (Pal2)
            {
                case "BrightPastel":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.BrightPastel;
                    break;
                case "Berry":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Berry;
                    break;
                case "Chocolate":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Chocolate;
                    break;
                case "EarthTones":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.EarthTones;
                    break;
                case "Excel":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Excel;
                    break;
                case "Fire":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Fire;
                    break;
                case "GrayScale":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Grayscale;
                    break;
                case "Light":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Light;
                    break;
                case "Pastel":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Pastel;
                    break;
                case "SeaGreen":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SeaGreen;
                    break;
                case "SemiTransparent":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SemiTransparent;
                    break;
                case "Bright":
                    this.chart2.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Bright;
                    break;
            }
            // Chart3's palette follows the same rules and also ends up on BrightPastel when
            // Chart3Palette has no value.
            string Pal3 = DotNetCRM_RegKey.GetValue("Chart3Palette", "BrightPastel").ToString();
            // As in the other two palette switches, an unmatched name leaves chart3's first series
            // unchanged rather than resetting it to the default.
            switch (Pal3)
            {
                case "BrightPastel":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.BrightPastel;
                    break;
                case "Berry":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Berry;
                    break;
                case "Chocolate":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Chocolate;
                    break;
                case "EarthTones":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.EarthTones;
                    break;
                case "Excel":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Excel;
                    break;
                case "Fire":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Fire;
                    break;
                case "GrayScale":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Grayscale;
                    break;
                case "Light":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Light;
                    break;
                case "Pastel":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Pastel;
                    break;
                case "SeaGreen":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SeaGreen;
                    break;
                case "SemiTransparent":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.SemiTransparent;
                    break;
                // Bright and BrightPastel are separate labels, and switch matching is
                // whole-string, so "Bright" never falls into the BrightPastel case or the reverse.
                case "Bright":
                    this.chart3.Series[0].Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Bright;
                    break;

            }

            // Chart type names map one-to-one onto SeriesChartType members. Chart1Type defaults to
            // "Funnel", so with no stored value the Funnel case near the end of this switch is
            // taken.
            string ChartType1 = DotNetCRM_RegKey.GetValue("Chart1Type", "Funnel").ToString();
            // These thirty-three labels are written out by hand rather than parsed from the enum,
            // and the same list is repeated for chart2 and chart3. A new chart type needs a case
            // in all three switches, and an unmatched name keeps the existing chart type.
            switch (ChartType1)
            {
                case "Point":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
                    break;
                case "FastPoint":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint;
                    break;
                case "Bubble":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bubble;
                    break;
                case "Line":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
                    break;
                case "Spline":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Spline;
                    break;
                case "StepLine":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StepLine;
                    break;
                case "FastLine":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine;
                    break;
                case "Bar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bar;
                    break;
                case "StackedBar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar;
                    break;
                case "StackedBar100":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100;
                    break;
                case "Column":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column;
                    break;
                case "StackedColumn":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;
                    break;
                case "StackedColumn100":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100;
                    break;
                case "Area":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area;
                    break;
                case "SplineArea":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.SplineArea;
                    break;
                case "StackedArea":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea;
                    break;
                case "StackedArea100":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea100;
                    break;
                case "Pie":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Stock;
                    break;
                // The label is spelled "Candelstick" while the enum member is Candlestick, so only
                // a stored value with this exact spelling selects candlestick rendering;
                // "Candlestick" matches no case.
                case "Candelstick":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Candlestick;
                    break;
                case "Range":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;
                    break;
                case "Radar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Radar;
                    break;
                case "Polar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Polar;
                    break;
                case "ErrorBar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ErrorBar;
                    break;
                case "BoxPlot":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.BoxPlot;
                    break;
                case "Renko":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Renko;
                    break;
                case "ThreeLineBreak":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ThreeLineBreak;
                    break;
                case "Kagi":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Kagi;
                    break;
                case "PointAndFigure":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.PointAndFigure;
                    break;
                // This is the branch chart1 takes by default, because "Funnel" is the fallback
                // passed to GetValue above.
                case "Funnel":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }

            // Chart2 falls back to "StackedColumn" when Chart2Type is absent, giving it a
            // different default from chart1 and chart3.
            string ChartType2 = DotNetCRM_RegKey.GetValue("Chart2Type", "StackedColumn").ToString();
            // Same label set as chart1's switch, applied to chart2's first series; the two lists
            // are kept in step only by hand.
            switch (ChartType2)
            {
                case "Point":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
                    break;
                case "FastPoint":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint;
                    break;
                case "Bubble":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bubble;
                    break;
                case "Line":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
                    break;
                case "Spline":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Spline;
                    break;
                case "StepLine":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StepLine;
                    break;
                case "FastLine":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine;
                    break;
                case "Bar":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bar;
                    break;
                case "StackedBar":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar;
                    break;
                case "StackedBar100":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100;
                    break;
                case "Column":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column;
                    break;
                // Default path for chart2: a missing Chart2Type yields "StackedColumn", which
                // lands here.
                case "StackedColumn":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;
                    break;
                case "StackedColumn100":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100;
                    break;
                case "Area":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area;
                    break;
                case "SplineArea":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.SplineArea;
                    break;
                case "StackedArea":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea;
                    break;
                case "StackedArea100":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea100;
                    break;
                case "Pie":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Stock;
                    break;
                // Same spelling rule as chart1: the stored value must read "Candelstick" for
                // chart2 to switch to Candlestick.
                case "Candelstick":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Candlestick;
                    break;
                case "Range":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;
                    break;
                case "Radar":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Radar;
                    break;
                case "Polar":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Polar;
                    break;
                case "ErrorBar":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ErrorBar;
                    break;
                case "BoxPlot":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.BoxPlot;
                    break;
                case "Renko":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Renko;
                    break;
                case "ThreeLineBreak":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ThreeLineBreak;
                    break;
                case "Kagi":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Kagi;
                    break;
                case "PointAndFigure":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.PointAndFigure;
                    break;
                case "Funnel":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }

            // Chart3 defaults to "Pie" when Chart3Type has no value.
            string ChartType3 = DotNetCRM_RegKey.GetValue("Chart3Type", "Pie").ToString();
            // Last of the six setting switches. After it the method ends, and each chart keeps
            // whatever title, palette and type were applied above.
            switch (ChartType3)
            {
                case "Point":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
                    break;
                case "FastPoint":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint;
                    break;
                case "Bubble":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bubble;
                    break;
                case "Line":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line;
                    break;
                case "Spline":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Spline;
                    break;
                case "StepLine":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StepLine;
                    break;
                case "FastLine":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine;
                    break;
                case "Bar":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Bar;
                    break;
                case "StackedBar":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar;
                    break;
                case "StackedBar100":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedBar100;
                    break;
                case "Column":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Column;
                    break;
                case "StackedColumn":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn;
                    break;
                case "StackedColumn100":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedColumn100;
                    break;
                case "Area":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Area;
                    break;
                case "SplineArea":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.SplineArea;
                    break;
                case "StackedArea":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea;
                    break;
                case "StackedArea100":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.StackedArea100;
                    break;
                // Default path for chart3, reached when Chart3Type is missing or is stored as
                // exactly "Pie".
                case "Pie":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Stock;
                    break;
                // Chart3 uses the same "Candelstick" label, so the stored spelling rule is
                // identical for all three charts.
                case "Candelstick":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Candlestick;
                    break;
                case "Range":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;
                    break;
                case "Radar":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Radar;
                    break;
                case "Polar":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Polar;
                    break;
                case "ErrorBar":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ErrorBar;
                    break;
                case "BoxPlot":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.BoxPlot;
                    break;
                case "Renko":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Renko;
                    break;
                case "ThreeLineBreak":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ThreeLineBreak;
                    break;
                case "Kagi":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Kagi;
                    break;
                case "PointAndFigure":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.PointAndFigure;
                    break;
                case "Funnel":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }
        }
    }
}
