// The splash screen shown while the dashboard starts; it closes itself after two seconds.
using System.Drawing;
using System.Windows.Forms;

namespace SalesOutlookCRM
{
    public class Splash : Form
    {
        public Splash()
        {
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(360, 120);
            Controls.Add(new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, Font = new Font("Segoe UI", 14F), Text = "SalesOutlook CRM" });
            var timer = new Timer { Interval = 2000, Enabled = true };
            timer.Tick += (s, e) => { timer.Dispose(); Close(); };
        }
    }
}
