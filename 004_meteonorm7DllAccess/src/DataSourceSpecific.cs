/*
 * Splits imported data into hourly and monthly imports, next to the built-in data, with display
 * text attached through Description.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
	// Source of original meteorological data
	public enum DataSourceSpecific
	{
		[Description("Meteonorm 7 data")]
		Meteonorm					= 0,
		[Description("Imported hourly data")]
		ImportedHourlyData			= 1,
		[Description("Imported monthly data")]
		ImportedMonthlyData			= 2
	}
}
