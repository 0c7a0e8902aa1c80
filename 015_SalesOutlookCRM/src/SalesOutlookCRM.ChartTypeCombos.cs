/*
 * Event handlers for the main CRM form: one sets up a hover tooltip on NewButton, and three let
 * the user pick how each of three charts is drawn. Each chart handler reads the visible text of
 * its own combo box and matches it against a fixed list of labels. On a match, it sets the chart
 * type of the first series of chart1, chart2 or chart3 to the matching SeriesChartType. The
 * handlers share only the designer-created controls and toolTip1. They do not depend on each other
 * and can run in any order.
 */
using System; 
using System.Data.SqlClient;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;
using MetroFramework.Forms;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Runs on every pointer entry and applies the whole tooltip setup again each time. Because
        /// the values and text are the same on every pass, repeated entries leave toolTip1 in the
        /// same state as the first one.
        /// </summary>
        private void NewButton_MouseEnter(object sender, EventArgs e)
        {

            // Flips the balloon flag, but the next line sets it to true regardless, so after both
            // lines toolTip1 always draws as a balloon whatever its earlier state.
            toolTip1.IsBalloon = !toolTip1.IsBalloon;
            toolTip1.IsBalloon = true;
            // ToolTip timings are in milliseconds, so once shown the tip stays up for 5 seconds.
            toolTip1.AutoPopDelay = 5000;
            // The pointer must rest on the button for 1 second before the tip first appears.
            toolTip1.InitialDelay = 1000;
            // Moving from one tipped control to another shows the next tip after half a second
            // instead of the full initial delay.
            toolTip1.ReshowDelay = 500;
            // Shows the tip even while the form is not the active window.
            toolTip1.ShowAlways = true;
            // SetToolTip replaces any text already attached to NewButton rather than adding a
            // second tip. The style and delays set above belong to toolTip1 itself, so they also
            // apply to any other control that toolTip1 serves.
            toolTip1.SetToolTip(NewButton, "Click here to create an Account, Contact, Opportunity, Lead or Customer Service item");

        }
        private void RecentItemsMetro_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Maps the label in Chart1Graph to a chart type for the first series of chart1. Series
        /// with index above zero keep their own type, so a chart with several series can end up
        /// mixing types.
        /// </summary>
        private void Chart1Graph_SelectedIndexChanged(object sender, EventArgs e)
        {

            // A C# string switch compares with exact, case-sensitive matching, so the combo's
            // items must equal these labels character for character. For example, "line" or "Line
            // " matches nothing. There is no default branch, so unmatched or empty text leaves the
            // current chart type in place. Series[0] is read only inside a matching case, and it
            // throws if chart1 has no series.
            switch (Chart1Graph.Text)
            {
                case "Point":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point;
                    break;
                // FastPoint and FastLine (the "FastLine" case below) are the chart library's
                // speed-oriented types, which skip some per-point styling to render large point
                // counts faster.
                case "FastPoint":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastPoint;
                    break;
                // The chart library draws Bubble from two Y values per point: the second sets the
                // bubble size. Points with only one Y value do not carry a size.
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
                // StackedBar stacks this series' values on top of other stacked series in the same
                // category. The "100" variants rescale each category so the stack totals 100
                // percent.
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
                // The Area types fill the region between the line and the axis. SplineArea curves
                // the outline, and the stacked Area types follow the same stacking rule as the
                // bars above.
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
                // Pie and Doughnut plot one series as slices of a whole and draw no axes. The
                // chart library does not combine them with other series types in the same chart
                // area, so other series in that area matter.
                case "Pie":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                // Stock and Candlestick are drawn from four Y values per point: high, low, open
                // and close. A series filled with single values does not supply what these types
                // expect.
                case "Stock":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Stock;
                    break;
                // The case label is spelled "Candelstick" while the enum member is Candlestick.
                // The combo item must carry the label's spelling, or this branch never runs.
                case "Candelstick":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Candlestick;
                    break;
                // Range and RangeColumn draw a band or bar between two Y values per point: a low
                // and a high.
                case "Range":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Range;
                    break;
                case "RangeColumn":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.RangeColumn;
                    break;
                // Radar and Polar place points around a circle instead of on a horizontal X axis.
                // Polar reads the X value as an angle.
                case "Radar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Radar;
                    break;
                case "Polar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Polar;
                    break;
                // ErrorBar is drawn from three Y values per point: a center plus lower and upper
                // error bounds.
                case "ErrorBar":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.ErrorBar;
                    break;
                // BoxPlot expects six Y values per point, or a link to another series whose values
                // it summarizes.
                case "BoxPlot":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.BoxPlot;
                    break;
                // Renko, ThreeLineBreak, Kagi and PointAndFigure are computed by the chart library
                // from the series' values as price-movement charts. The points drawn come from
                // that computation, not one per data point. PointAndFigure reads high and low Y
                // values.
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
                // Funnel and Pyramid stack the series' values as horizontal segments of one shape.
                // Like Pie, they are drawn without axes.
                case "Funnel":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Funnel;
                    break;
                case "Pyramid":
                    this.chart1.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }
        }
        /// <summary>
        /// Does for chart2 what Chart1Graph_SelectedIndexChanged does for chart1, with the same
        /// labels and chart types. A label added to one handler has to be added to all three for
        /// the combos to stay consistent.
        /// </summary>
        private void metroComboBox2_SelectedIndexChanged_1(object sender, EventArgs e)
        {
            // Reads Chart2Graph.Text directly rather than the sender argument. Whichever control
            // raises this event, the selection in Chart2Graph decides what happens to chart2.
            switch (Chart2Graph.Text)
            {
                // The labels run in the same order as in the chart1 handler: point types, line
                // types, bar and column types, area types, and then the specialized types.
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
                // Same "Candelstick" label as the chart1 handler, so one item list works for all
                // three combo boxes.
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
                // These computed price-movement types replace the one-marker-per-point view of
                // chart2's first series until another label is chosen.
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
                // This is the last recognized label. Anything else falls out of the switch with
                // chart2 unchanged.
                case "Pyramid":
                    this.chart2.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }
        }
        /// <summary>
        /// Does for chart3 what the other two handlers do for their charts. It changes only
        /// Series[0] of chart3.
        /// </summary>
        private void metroComboBox3_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Reads Chart3Graph.Text, not the sender, and matches exactly as in the other
            // handlers. Unmatched text changes nothing, and a chart3 with no series throws only
            // when a label matches.
            switch (Chart3Graph.Text)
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
                // Selecting "Pie" here, for example, sets chart3.Series[0].ChartType to
                // SeriesChartType.Pie. The next label chosen replaces it, because each selection
                // overwrites the type instead of adding to it.
                case "Pie":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pie;
                    break;
                case "Doughnut":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Doughnut;
                    break;
                case "Stock":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Stock;
                    break;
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
                // After this final case, control leaves the handler with no further effect on
                // chart3 or the other two charts.
                case "Pyramid":
                    this.chart3.Series[0].ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Pyramid;
                    break;
            }
        }
    }
}
