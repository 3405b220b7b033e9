/*
 * Small helpers for month names, hours in a year and culture-independent number parsing that
 * returns null instead of throwing.
 */
using System;
using System.Globalization;

namespace Meteonorm7.Helpers.Misc
{
    public static class Time
    {
        /// <summary>
        /// English month name of the rows 0 to 11 of a monthly table; "Year" for the row after them
        /// </summary>
        public static string MonthOrYearFromRowIndex(int rowIndex)
        {
            return rowIndex >= 0 && rowIndex < 12 ? CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(rowIndex + 1) : "Year";
        }

        public static int HoursInAYear(int year)
        {
            // 366 × 24 = 8784 hours in leap years, 365 × 24 = 8760 otherwise.
            return DateTime.IsLeapYear(year) ? 8784 : 8760;
        }
    }

    public static class ParseToNumber
    {
        public static float? ToNullableFloat(string text)
        {
            float value;
            // Invariant culture means a dot is always the decimal separator; null, empty or
            // unparseable text gives null.
            return float.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value) ? value : (float?)null;
        }

        public static int? ToNullableInt(string text)
        {
            int value;
            return int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : (int?)null;
        }
    }
}
