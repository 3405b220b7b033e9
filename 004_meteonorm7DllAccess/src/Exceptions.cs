/*
 * Errors reported by the native meteorological library become exceptions whose text comes from the
 * numeric error code, not from a message passed at construction. DLLException stores the code and
 * overrides Message to translate it into a readable sentence. TMY3Exception fixes the code to the
 * missing-TMY3 case and also keeps the WMO station number, so callers can read the file location
 * through Url.
 */
using System;

namespace meteonorm7DllAccess {
    /// <summary>
    /// class for Exceptions concerning d70meteo.dll
    /// </summary>
    [Serializable]
    public class DLLException : Exception {

        /// <summary>
        /// the error code that is thrown by the dll
        /// </summary>
        protected DLLErrorCode ErrorCode;

        /// <summary>
        /// gets error message
        /// </summary>
        public override string Message {
            // The message is worked out on every read, so it always matches the current ErrorCode.
            get {
                // The conditional chain compares ErrorCode against one enum member at a time. Any
                // code it does not list falls through to the "Unknown error" text. That text shows
                // the member's name when the value is a defined enum member, and the bare number
                // when it is not. For example, a cast from 999 that matches no member would read
                // "Unknown error (Code 999) occured."
                return ErrorCode == DLLErrorCode.NoError
                    ? "No error"
                    : ErrorCode == DLLErrorCode.InterpolatioNotPossible
                    ? "Interpolation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfDailyValuesForGhNotPossible
                    ? "Generation of daily values for global radiation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfHourlyValuesForGhNotPossible
                    ? "Generation of hourly values for global radiation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfMinuteValuesForGhNotPossible
                    ? "Generation of minute values for global radiation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfDhNotPossible
                    ? "Generation of diffuse radiation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfTaNotPossible
                    ? "Generation of temperature not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfFfNotPossible
                    ? "Generation of windspeed not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfRrNotPossible
                    ? "Generation of precipitation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfTdNotPossible
                    ? "Generation of humidity not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfGLongNotPossible
                    ? "Generation of longwave radiation not possible"
                    : ErrorCode == DLLErrorCode.GenerationOfSdNotPossible
                    ? "Generation of sunshine duration not possible"
                    : ErrorCode == DLLErrorCode.ClimateDataNotFound
                    ? "Climate data not found"
                    : ErrorCode == DLLErrorCode.UnknownWMO
                    ? "WMO number unknown"
                    : ErrorCode == DLLErrorCode.CalculationOfVariableMonthlyTaNotPossible
                    ? "Calculation of variable monthly values for temperature not possible"
                    : ErrorCode == DLLErrorCode.CalculationOfVariableMonthlyGaNotPossible
                    ? "Calculation of variable monthly values for global radiation not possible"
                    : ErrorCode == DLLErrorCode.NoTMY3DatasetFound
                    ? "No TMY3 dataset found."
                    : ErrorCode == DLLErrorCode.HourlyImportFileInvalid
                    ? "Hourly values import file is invalid"
                    : ErrorCode == DLLErrorCode.IncorrigibleTimezoneInHourlyImportFIle
                    ? "Incorrect and incorrigible timezone in the hourly values import file"
                    : ErrorCode == DLLErrorCode.InterpolationGhNotPossible
                    ? "Interpolation of global radiation not possible"
                    : ErrorCode == DLLErrorCode.InterpolationGhSatNotPossible
                    ? "Interpolation based on satellite data not possible (for Gh)"
                    : ErrorCode == DLLErrorCode.InterpolationTaNotPossible
                    ? "Interpolation of temperature not possible"
                    : ErrorCode == DLLErrorCode.NoDbAccess
                    ? "Not able to access Database"
                    : string.Format("Unknown error (Code {0}) occured.", ErrorCode);
            }
        }

        /// <summary>
        /// default constructor of <c>DLLException</c>
        /// </summary>
        public DLLException() : base() { }

        /// <summary>
        /// constructor from <c>DLLErrorCode</c>
        /// </summary>
        /// <param name="errorCode">error code</param>
        public DLLException(DLLErrorCode errorCode) {
            // No message is handed to the base Exception, because the Message override builds the
            // text from this code.
            ErrorCode = errorCode;
        }
        /// <summary>
        /// constructor from <c>Int32</c>
        /// </summary>
        /// <param name="errorCode">error code</param>
        public DLLException(int errorCode) {
            // Casting an int to the enum does not check it. A number with no matching member is
            // stored as is and reported through the fallback message with its numeric value.
            ErrorCode = (DLLErrorCode)errorCode;
        }
    }

    /// <summary>
    /// class for Exceptions concerning d70meteo.dll
    /// </summary>
    public class TMY3Exception : DLLException {
        /// <summary>
        /// the World Meteorological Organisation number of the climate file that couldn't be loaded
        /// </summary>
        protected string WMO;

        /// <summary>
        /// the URL where the file should have been located
        /// </summary>
        public string Url {
            // Url is rebuilt from WMO on each read, so it follows whatever value WMO holds at the
            // time.
            get {
                // The WMO text goes just before the fixed "ndry3.rdm" file suffix, so a WMO of
                // "123" gives a file named "123ndry3.rdm". A null WMO is formatted as empty, which
                // leaves only the suffix.
                return string.Format("https://climate-files.example/tmy3/{0}ndry3.rdm", WMO);
            }
        }

        /// <summary>
        /// constructor from WMO number
        /// </summary>
        /// <param name="wmo">WMO number of the missing climate file</param>
        public TMY3Exception(string wmo){
            // Setting the code here makes the inherited Message return the "No TMY3 dataset
            // found." text. The WMO number itself does not appear in that message.
            ErrorCode = DLLErrorCode.NoTMY3DatasetFound;
            // The station number is kept only so that Url can build the expected file location
            // from it.
            WMO = wmo;
        }
    }
}
