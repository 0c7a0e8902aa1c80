using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace SalesOutlookCRM.Tests
{
    // "Load Activities": the notes of the CRM folder through the add-in's SalesOutlook.Connect.
    [Collection("dashboard")]
    public class ActivitiesTests : IClassFixture<OutlookHost>, IDisposable
    {
        private readonly SalesOutlookCRM crm = new SalesOutlookCRM();

        public ActivitiesTests()
        {
            crm.Show();
        }

        public void Dispose()
        {
            crm.Dispose();
        }

        [Fact]
        public void LoadActivitiesListsTheNotesThroughConnect()
        {
            const BindingFlags any = BindingFlags.NonPublic | BindingFlags.Instance;
            typeof(SalesOutlookCRM).GetMethod("metroLink15_Click_1", any).Invoke(crm, new object[] { crm, EventArgs.Empty });
            var grid = (DataGridView)typeof(SalesOutlookCRM).GetField("ActivityGrid", any).GetValue(crm);
            var row = grid.Rows.Cast<DataGridViewRow>().Single();
            Assert.Equal("Called Jane", row.Cells[2].Value);
            Assert.Equal("Acme Corp", row.Cells["Company"].Value);
            Assert.Equal("INOTE1", row.Cells[5].Value);
        }
    }
}
