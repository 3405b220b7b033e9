/*
 * Converts a day-of-year number into a month and day pair, and formats a decimal hour as
 * hours-and-minutes text.
 */
using System;
using System.Collections.Generic;

namespace Meteonorm7.Models
{
	public class DateTimeHelper
	{
		/// <summary>
		/// Walks the cumulative month ends from January; when sy is true, each boundary after
		/// February moves one day later, giving a 366-day table. Example: dy 60 gives month 3, day
		/// 1 with sy false, but month 2, day 29 with sy true. Values above the last boundary leave
		/// month and day at 0; the result always has the two keys "month" and "day".
		/// </summary>
		public static Dictionary<string, int> FindMonthByDay(int dy, bool sy)
		{
			int month = 0;
			int day = 0;

			Dictionary<string,int> data = new Dictionary<string, int>();
		
			if (dy <= 31) 
			{
				month = 1;
				day = dy;
			} else if (dy <= 59 || (dy == 60 && sy)) {  
				month = 2;
				day = (dy - 31) ;
			} else if (dy <= 90 || (dy == 91 && sy)) {  
				month = 3;
				day = sy ? (dy - 60) : (dy - 59);
			} else if (dy <= 120 || (dy == 121 && sy)) {  
				month = 4;
				day = sy ? (dy - 91) : (dy - 90);
			} else if (dy <= 151 || (dy == 152 && sy)) {  
				month = 5;
				day = sy ? (dy - 121) : (dy - 120);
			} else if (dy <= 181 || (dy == 182 && sy)) {  
				month = 6;
				day = sy ? (dy - 152) : (dy - 151);
			} else if (dy <= 212 || (dy == 213 && sy)) {  
				month = 7;
				day = sy ? (dy - 182) : (dy - 181);
			} else if (dy <= 243 || (dy == 244 && sy)) {  
				month = 8;
				day = sy ? (dy - 213) : (dy - 212);
			} else if (dy <= 273 || (dy == 274 && sy)) {  
				month = 9;
				day = sy ? (dy - 244) : (dy - 243);
			} else if (dy <= 304 || (dy == 305 && sy)) {  
				month = 10;
				day = sy ? (dy - 274) : (dy - 273);
			} else if (dy <= 334 || (dy == 335 && sy)) {  
				month = 11;
				day = sy ? (dy - 305) : (dy - 304);
			} else if (dy <= 365 || (dy == 366 && sy)) {  
				month = 12;
				day = sy ? (dy - 335) : (dy - 334);
			}
			data.Add("month",month);
			data.Add("day", day);
			return data;
		}

        public static string getFormattedTime(float dTime)
        {
            var time = "";
            var hours = Math.Truncate((double)dTime);
            // Example: 7.999 gives hours 7 and minutes round(59.94) = 60, so the carry below turns
            // it into 8:00; 7.05 gives 3 minutes, padded to 7:03.
            var minutes = Math.Round(((double)dTime - hours) * 60, 0);
            if (minutes == 60)
            {
                hours += 1;
                minutes = 0;
            }
            if (minutes < 10)
            {
                time = hours + ":0" + minutes;
            }
            else
            {
                time = hours + ":" + minutes;
            }
            return time;
        }
  }
}
