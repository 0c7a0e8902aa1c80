using System;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
namespace SalesOutlookCRM
{
	partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
	{
		private class WizardPages : TabControl
		{
			protected override void WndProc(ref Message m)
			{
				// Hide tabs by trapping the TCM_ADJUSTRECT message
				if (m.Msg == 0x1328 && !DesignMode)
				{
					m.Result = (IntPtr) 1;
				}
				else
				{
					base.WndProc(ref m);
				}
			}

			protected override void OnKeyDown(KeyEventArgs ke)
			{
				// Lock out ctrl+tab from changing tabs
				if (ke.Control && ke.KeyCode == Keys.Tab)
				{
				}
				else
				{
					base.OnKeyDown(ke);
				}
			}
		}
	}
}
