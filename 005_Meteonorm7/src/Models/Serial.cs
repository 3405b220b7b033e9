using System.Text.RegularExpressions;

namespace Meteonorm7.Models
{
    public class Serial
    {
        /// <summary>
        /// Checks if a serial is a valid serial (works even without spaces, minus and underlines)
        /// </summary>
        /// <param name="serial">Serial</param>
        public static bool Valid(string serial)
        {
            bool isValid = false;
            string cleanSerial = CleanSerialString(serial);

            if (cleanSerial.Length == 16)
            {
                //Calculate checksum
                var checksum = 0;
                //Checksum is between first 15 letters
                for (int i = 0; i < 15; i++)
                {
                    //Every second letter is doubled
                    if (i % 2 == 0)
                    {
                        checksum += cleanSerial[i] - 65;
                    }
                    else
                    {
                        checksum += 2 * (cleanSerial[i] - 65);
                    }
                }
                checksum += cleanSerial[15] - 65;
                if (checksum % 26 == 7)
                {
                    isValid = true;
                }
            }
            return isValid;
        }

        /// <summary>
        /// Deduce the serials license type
        /// </summary>
        /// <param name="serial">Serial</param>
        public static int GetLicenseType(string serial)
        {
            var licenseType = 0;
            if (Valid(serial))
            {
                int a, b, c;
                string cleanSerial = CleanSerialString(serial);
                a = cleanSerial[12] - 65;
                b = cleanSerial[13] - 65;
                c = cleanSerial[14] - 65;
                licenseType = (a * b + c) % 26;
            }
            return licenseType;
        }

        /// <summary>
        /// Strips everything but letters from the serial etc
        /// </summary>
        /// <param name="serial">Serial</param>
        public static string CleanSerialString(string serial)
        {
            if (serial == null)
            {
                return "";
            }
            return Regex.Replace(serial.ToUpper(), "[^A-Z]", "");
        }
    }
}
