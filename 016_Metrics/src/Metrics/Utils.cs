using Microsoft.Win32;
using NetOffice.ExcelApi;
using NetOffice.ExcelApi.Enums;

namespace Metrics
{
    static class Utils
    {
        const string InterfaceSettingsKey = @"HKEY_CURRENT_USER\Software\BeldaTo\BellsAndWhistlesAddin";

        /// <summary>
        /// A setting saved by the window, or defaultValue when there is none.
        /// </summary>
        public static object GetInterfaceSetting(string name, object defaultValue)
        {
            return Registry.GetValue(InterfaceSettingsKey, name, defaultValue) ?? defaultValue;
        }

        /// <summary>
        /// Adds a chart of dataRange beside the data: its first column names the categories, the
        /// next ones (series1, series2) are the series, which the row above the range names.
        /// </summary>
        public static void CreateExcelChart(_Worksheet sheet, XlChartType chartType, string title, Range dataRange,
            string series1, string series2, string valueTitle, string categoryTitle)
        {
            ChartObject chartObject = sheet.ChartObjects().Add(300, 20, 600, 350);
            chartObject.Chart.ChartWizard(dataRange, chartType, null, null, null, null, true, title, categoryTitle, valueTitle);
        }
    }
}
