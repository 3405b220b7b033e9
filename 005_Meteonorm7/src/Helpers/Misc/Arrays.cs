/*
 * Array helpers: a text dump of a float grid and an extension that copies a slice into a new
 * array.
 */
using System;
using System.Globalization;

namespace Meteonorm7.Helpers.Misc
{
    public static class Arrays
    {
        public static string TwoDimensionalFloatsToString(float[,] myFloats)
        {
            string stringRepresentation = "";
            for (int row = 0; row < myFloats.GetLength(0); row++)
            {
                stringRepresentation += row.ToString(CultureInfo.InvariantCulture) + ": ";

                // Only the first 12 columns of each row are printed, so a grid narrower than 12
                // columns throws IndexOutOfRangeException.
                for (int col = 0; col < 12; col++)
                {
                    stringRepresentation += myFloats[row, col].ToString(CultureInfo.InvariantCulture) + " ";
                }

                stringRepresentation += "...\n";
            }

            return stringRepresentation;
        }

        public static T[] Slice<T>(this T[] data, int index, int length)
        {
            T[] result = new T[length];
            // Array.Copy throws when index plus length runs past the end of data.
            Array.Copy(data, index, result, 0, length);
            return result;
        }
    }
}
