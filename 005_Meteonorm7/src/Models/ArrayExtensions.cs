namespace Meteonorm7.Models
{
    public static class ArrayExtensions
    {
        /// <summary>
        /// Returns a new array with rows and columns swapped
        /// </summary>
        public static T[,] Transpose<T>(this T[,] array)
        {
            int rows = array.GetLength(0), cols = array.GetLength(1);
            var result = new T[cols, rows];
            for (int r = 0; r < rows; r++)
            {
                for (int c = 0; c < cols; c++)
                {
                    result[c, r] = array[r, c];
                }
            }
            return result;
        }
    }
}
