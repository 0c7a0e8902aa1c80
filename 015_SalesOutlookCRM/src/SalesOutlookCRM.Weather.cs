// The weather text of the tool bar: for the City, State and Country saved by the settings dialog,
// from the add-in's weather service (MyTable.GetWeather).
using Microsoft.Win32;

namespace SalesOutlookCRM
{
    public partial class SalesOutlookCRM
    {
        private void getweather()
        {
            RegistryKey key = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\SalesOutlook");
            Weather.Text = MyTable.GetWeather(key.GetValue("City", "").ToString(), key.GetValue("State", "").ToString(), key.GetValue("Country", "").ToString());
        }

        private void updateweather()
        {
            getweather();
        }
    }
}
