using System;

namespace meteonorm7DllAccess
{
 
    public static class LegacyValueExtensions
    {
        /// <summary>
        /// Used as default value for comparing doubles.
        /// </summary>
        public const float Epsilon = 1e-6f;
 
        /// <summary>
        /// Meteonorm internal (default) null value.
        /// </summary>
        public const float NullValue = -999;
 
        /// <summary>
        /// Meteonorm internal (default) null value.
        /// </summary>
        public const float NullValue2 = -998;
 
        /// <summary>
        /// Converts a value to its Nullable equivalent.
        /// </summary>
        public static float? AsNullable(this float value)
        {
            if (Math.Abs(value - NullValue) > Epsilon && Math.Abs(value - NullValue2) > Epsilon)
                return value;
            else
                return null;
        }
 
        /// <summary>
        /// Converts a value to its Nullable equivalent.
        /// </summary>
        public static double? AsNullable(this double value)
        {
            if (Math.Abs(value - NullValue) > Epsilon && Math.Abs(value - NullValue2) > Epsilon)
                return value;
            else
                return null;
        }
 
        /// <summary>
        /// Converts a value to its Nullable equivalent.
        /// </summary>
        public static int? AsNullable(this int value)
        {
            if (value != NullValue && value != NullValue2)
                return value;
            else
                return null;
        }
 
        /// <summary>
        /// Converts a value to its Nullable equivalent.
        /// </summary>
        public static short? AsNullable(this short value)
        {
            if (value != NullValue && value != NullValue2)
                return value;
            else
                return null;
        }
 
        /// <summary>
        /// Gets the underlying value of a Nullable or returns Meteonorm's default NullValue.
        /// </summary>
        public static float AsNonNullable(this float? value)
        {
            return value == null ? NullValue : value.Value;
        }
 
        /// <summary>
        /// Gets the underlying value of a Nullable or returns Meteonorm's default NullValue.
        /// </summary>
        public static double AsNonNullable(this double? value)
        {
            return value == null ? NullValue : value.Value;
        }
 
        /// <summary>
        /// Gets the underlying value of a Nullable or returns Meteonorm's default NullValue.
        /// </summary>
        public static int AsNonNullable(this int? value)
        {
            return value == null ? (int)NullValue : value.Value;
        }
 
        /// <summary>
        /// Gets the underlying value of a Nullable or returns Meteonorm's default NullValue.
        /// </summary>
        public static short AsNonNullable(this short? value)
        {
            return value == null ? (short)NullValue : value.Value;
        }
 
        /// <summary>
        /// Transposes a matrix.
        /// </summary>
        public static float[,] Transpose(float[,] input)
        {
            int columns = input.GetLength(0);
            int rows = input.GetLength(1);
 
            float[,] output = new float[rows,columns];
 
            for (int i = 0; i < columns; i++)
            {
                for (int j = 0; j < rows; j++)
                {
                    output[j, i] = input[i, j];
                }
            }
            return output;
        }
    }
}
