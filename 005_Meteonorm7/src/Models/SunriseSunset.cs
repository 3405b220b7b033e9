using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    public struct SunTuple
    {
        public readonly DateTimeOffset Sunrise;
        public readonly DateTimeOffset Sunset;

        public SunTuple(DateTimeOffset sunrise, DateTimeOffset sunset)
        {
            Sunrise = sunrise;
            Sunset = sunset;
        }
    }

    public class SunriseSunset
    {
        internal SunriseSunset(DateTimeOffset date, List<SunTuple> sunrisesSunsets)
        {
            Date = date;
            SunrisesSunsets = sunrisesSunsets.ToArray();

            if (!sunrisesSunsets.Any())
            {
                return;
            }

            FirstSunrise = sunrisesSunsets[0].Sunrise;

            foreach (var tuple in sunrisesSunsets)
            {
                if (tuple.Sunrise < FirstSunrise)
                {
                    FirstSunrise = tuple.Sunrise;
                }

                if (tuple.Sunset > LastSunset)
                {
                    LastSunset = tuple.Sunset;
                }
            }
        }

        public DateTimeOffset Date { get; private set; }

        public SunTuple[] SunrisesSunsets { get; private set; }

        public DateTimeOffset FirstSunrise { get; private set; }

        public DateTimeOffset LastSunset { get; private set; }

        public string Day
        {
            get { return Date.Day.ToString(CultureInfo.InvariantCulture); }
        }

        public string Month
        {
            get { return Date.Month.ToString(CultureInfo.InvariantCulture); }
        }

        /// <summary>
        /// Converts the sunriseandset (sau) array to a list of readable sunrise and sunset objects with exact hours and minutes. Usable for the graphs in meteonorm7 and viewer.
        /// In the sau array the fractional part of a value defines the fraction of an hour. E.g 4.5 means 4:30. SunriseSunset converts this row to a readable format.
        /// Each day holds pairs of rise and set values; a value of 0 ends the list of pairs for that day.
        /// In the DLL, everything counts from 1-24. This function maps the range to 0-23.
        /// </summary>
        /// <param name="sau">Raw sau file from the Meteonorm DLL.</param>
        /// <param name="year">The year the values belong to.</param>
        /// <param name="calculatedTimezone">Timezone offset in hours; 0 is used if none is given.</param>
        /// <returns>One entry per day, each holding all sunrise and sunset pairs of that day.</returns>
        public static List<SunriseSunset> CreateYearFromLegacy(float[,] sau, int year, float? calculatedTimezone)
        {
            var transposedSau = sau.Transpose(); //instantiate one new array 365x8 to create a nice table format. For some reason all the DLL methods return the transposed array.
            var timezone = calculatedTimezone ?? 0;
            var timezoneHours = (int) Math.Truncate(timezone);
            var timezoneMinutes = (int) ((timezone - timezoneHours)*60);
            var myTimeOffset = new TimeSpan(0, timezoneHours, timezoneMinutes, 0);

            var results = new List<SunriseSunset>();
            var dateToAdd = new DateTimeOffset(year, 1, 1, 1, 0, 0, myTimeOffset);
            for (int i = 0; i < GetLengthOfYear(transposedSau); i++) //loops through the raw values
            {
                var dateToAddLocal = dateToAdd.AddDays(i);
                var inters = new List<SunTuple>();
                for (int j = 0; j < transposedSau.GetLength(1)-1; j += 2) //always two fields for rise and set
                {

                    if (Math.Abs(transposedSau[i, j]) < 0.001) //if no more readable values for this day, break the loop.
                    {
                        break;
                    }
                    float from = transposedSau[i, j];
                    float to = transposedSau[i, j + 1];
                    var fromS = dateToAddLocal.Add(TimeSpanFromSau(from));
                    var toS = dateToAddLocal.Add(TimeSpanFromSau(to));
                    var tuple = new SunTuple(fromS, toS);
                    inters.Add(tuple);
                }
                results.Add(new SunriseSunset(dateToAddLocal, inters));
            }
            
            return results;
        }

        private static TimeSpan TimeSpanFromSau(float sau)
        {
            var hours = (int) sau;
            var minutes = (int) ((sau - hours)*60);
            hours--;
            return new TimeSpan(0, hours, minutes, 0);
        }

        /// <summary>
        /// Number of days in the transposed sau array; the last row only counts if it holds a value.
        /// </summary>
        /// <param name="transposedSau">The transposed sau array.</param>
        /// <returns>The number of days to read.</returns>
        private static int GetLengthOfYear(float[,] transposedSau)
        {
            var returnValue = transposedSau.GetLength(0) - 1;
            if (Math.Abs(transposedSau[returnValue, 0]) > 0.001)
            {
                returnValue++;
            }
            return returnValue;
        }
    }
}
