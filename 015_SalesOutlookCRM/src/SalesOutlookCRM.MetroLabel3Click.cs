/*
 * Adds one click handler with an empty body to the partial SalesOutlookCRM form, so calling it
 * changes no state.
 */
using System;
using System.Windows.Forms;
using MetroFramework.Forms;
using System.Data.SqlClient;
using System.Windows.Forms.DataVisualization.Charting;


namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM : MetroForm
    {
        /// <summary>
        /// Matches the EventHandler signature, so it can be subscribed to a control's Click event.
        /// </summary>
        private void metroLabel3_Click(object sender, EventArgs e)
        {

        }
    }
}
