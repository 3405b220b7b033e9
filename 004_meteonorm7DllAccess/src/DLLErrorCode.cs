// Enum type constants for POM definition
namespace meteonorm7DllAccess
{
	/// <summary>
	/// Integer status codes, with 0 meaning no error. Codes 1 to 12 run in sequence, and codes from
	/// 101 up form a separate block.
	/// </summary>
	public enum DLLErrorCode
	{
		NoError							= 0,
		// General
		InterpolatioNotPossible			= 1,
		// Daily
		GenerationOfDailyValuesForGhNotPossible	= 2,
		// Hourly
		GenerationOfHourlyValuesForGhNotPossible = 3,
		// Minute
		GenerationOfMinuteValuesForGhNotPossible = 4,
		GenerationOfDhNotPossible		= 5,
		GenerationOfTaNotPossible		= 6,
		GenerationOfFfNotPossible		= 7,
		GenerationOfRrNotPossible		= 8,
		GenerationOfTdNotPossible		= 9,
		GenerationOfGLongNotPossible	= 10,
		GenerationOfSdNotPossible		= 11,
		ClimateDataNotFound				= 12,
		/// <summary>
		/// Values jump from 12 to 101 here, so code that maps or range-checks these codes must not
		/// assume a contiguous range.
		/// </summary>
		UnknownWMO						= 101,
		CalculationOfVariableMonthlyTaNotPossible		= 102,
		CalculationOfVariableMonthlyGaNotPossible		= 103,
		NoTMY3DatasetFound				= 104,
		HourlyImportFileInvalid			= 105,
		IncorrigibleTimezoneInHourlyImportFIle = 106,
        InterpolationGhNotPossible = 107,
        InterpolationGhSatNotPossible = 108,
        InterpolationTaNotPossible = 109,
        NoDbAccess = 110
	}
}
