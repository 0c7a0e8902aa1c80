// The chart data the designer bound (its typed DataSets and table adapters were lost with it):
// each chart's DataSet holds one table, DataTable1, which its adapter fills with the chart's SQL.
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

        public int Fill(DataTable dataTable)
        {
            throw new NotImplementedException();
        }
    }
}
