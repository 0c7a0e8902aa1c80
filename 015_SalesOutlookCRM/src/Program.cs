// The program's start: the dashboard, after the splash screen unless started with NoSplash (as
// the add-in's launcher does).
using System;
using System.Linq;
using System.Windows.Forms;

namespace SalesOutlookCRM
{
    internal static class Program
    {
        [STAThread]
        private static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            var crm = new SalesOutlookCRM();
            if (!args.Contains("NoSplash", StringComparer.OrdinalIgnoreCase))
            {
                crm.StartForm();
            }
            Application.Run(crm);
        }
    }
}
