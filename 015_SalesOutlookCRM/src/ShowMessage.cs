// The small window the dashboard shows while it loads, or with a message put into its first
// control.
using System.Drawing;
using System.Windows.Forms;

namespace SalesOutlookCRM
{
    public class ShowMessage : Form
    {
        public ShowMessage()
        {
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            TopMost = true;
            ClientSize = new Size(360, 90);
            Text = "SalesOutlook CRM";
            Controls.Add(new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, Text = "Loading, please wait..." });
        }
    }
}
