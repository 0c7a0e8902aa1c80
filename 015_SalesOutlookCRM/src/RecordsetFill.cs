// Mono has no OleDb, so OleDbDataAdapter.Fill(DataTable, recordset) is done here: the rows of an
// ADO recordset, from the current one to EOF, become the rows of the table, one column per field.
using System;
using System.Data;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM
    {
        internal static int RecordsetFill(DataTable table, dynamic recordset)
        {
            int rows = 0;
            for (; !recordset.EOF; recordset.MoveNext(), rows++)
            {
                for (int i = 0; i < recordset.Fields.Count; i++)
                {
                    string name = recordset.Fields[i].Name;
                    object value = recordset.Fields[i].Value;
                    if (!table.Columns.Contains(name))
                    {
                        table.Columns.Add(name, value == null || value is DBNull ? typeof(string) : value.GetType());
                    }
                }
                DataRow row = table.NewRow();
                for (int i = 0; i < recordset.Fields.Count; i++)
                {
                    row[(string)recordset.Fields[i].Name] = recordset.Fields[i].Value ?? DBNull.Value;
                }
                table.Rows.Add(row);
            }
            return rows;
        }
    }
}
