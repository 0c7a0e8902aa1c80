using System;

using System.Drawing.Printing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

using Exception = System.Exception;
using Microsoft.CSharp.RuntimeBinder;

namespace SalesOutlookCRM
{
	public partial class SalesOutlookCRM : MetroFramework.Forms.MetroForm
	{
	}
}
