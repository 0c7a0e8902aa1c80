/*
 * Wraps late-bound COM calls that query Outlook items into an ADODB recordset and fetch weather
 * text, plus calendar-quarter arithmetic where GetFirstDayOfQuarter combines GetQuarter and
 * AddQuarters.
 */
using System;

namespace SalesOutlookCRM
{
	partial class SalesOutlookCRM
	{
		public static class MyTable
		{
			public static int MySetting;

			public static ADODB.Recordset GetRecords(Microsoft.Office.Interop.Outlook.Items MyItems, string MySQL)
			{
				dynamic MyObject = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlookOMG.MAPITable");

				MyObject.Item = MyItems;

				ADODB.Recordset MyData = (ADODB.Recordset) Microsoft.VisualBasic.Interaction.CreateObject("ADODB.Recordset");
				MyData = (ADODB.Recordset) MyObject.ExecSQL((MySQL));


				MyObject = null;
				return MyData;
			}

			public static string GetWeather(string City, string State, string Country)
			{
				string MyWeather = "";

				try
				{
					dynamic MyObject = Microsoft.VisualBasic.Interaction.CreateObject("SalesOutlook.Connect");

					// Any exception leaves MyWeather as the empty string, so callers get "" rather
					// than an error.
					MyWeather = MyObject.getweather((City),  (State),  (Country));
				}
				catch (Exception)
				{
				}

				return MyWeather;
			}

			public static DateTime GetFirstDayOfQuarter(DateTime originalDate)
			{
				// For 15 May, GetQuarter gives 2, so January 1 plus one quarter yields 1 April.
				return AddQuarters(new DateTime(originalDate.Year, 1, 1), GetQuarter(originalDate) - 1);
			}

			public static DateTime AddQuarters(DateTime originalDate, int quarters)
			{
				return originalDate.AddMonths(quarters * 3);
			}

			public static int GetQuarter(DateTime fromDate)
			{
				int index = fromDate.Month - 1;
				// Integer division maps months 1–3 to index 0–2 and quarter 1; December gives 11/3
				// = 3, quarter 4.
				return Math.Abs(index / 3) + 1;
			}

			public static bool RefreshMe()
			{
				return true;
			}
		}
	}
}
