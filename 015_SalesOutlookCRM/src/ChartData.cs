// The chart data the designer bound (its typed DataSets and table adapters were lost with it):
// each chart's DataSet holds one table, DataTable1, which its adapter fills with the chart's SQL
// (Chart1SQL..3 of the settings, handed over by LoadCharts).
using System;
using System.Data;

namespace SalesOutlookCRM
{
    public class ChartDataSet : DataSet
    {
        public ChartDataSet()
        {
            Tables.Add(DataTable1);
        }

        public DataTable DataTable1 { get; } = new DataTable("DataTable1");
    }

    public class ChartTableAdapter
    {
        public string CommandText { get; set; }

        // the reports database that the add-in's mapping builds
        public int Fill(DataTable dataTable)
        {
            var connection = new ADODB.Connection();
            connection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Environment.GetEnvironmentVariable("APPDATA") + @"\JalviLin\JalviLinReports.mdb");
            try
            {
                dataTable.Clear();
                return SalesOutlookCRM.RecordsetFill(dataTable, connection.Execute(CommandText, out _));
            }
            finally
            {
                connection.Close();
            }
        }
    }
}
