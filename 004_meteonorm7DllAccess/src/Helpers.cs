using System;
using System.IO;
using System.Windows;
using System.Runtime.Serialization.Formatters.Binary;

namespace meteonorm7DllAccess
{
    public class Helpers
    {
        public static double DegreesToRadians(double degrees)
        {
            return Math.PI * (degrees / 180.0);
        }
        public static double RadiansToDegrees(double radians)
        {
            return radians * (180.0 / Math.PI);
        }

        public static float[] GetColumnFromArray(int dimension, float[,] array) {
            var result = new float[array.GetLength(1)];
            for (int i = 0; i < result.Length; ++i)
                result[i] = array[dimension,i];
            return result;
        }
        /// <summary>
        /// Helps serializing results to file
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="result"></param>
        public static void SerializeResult(string filename, DLLResult result) {
            using (var s = new FileStream(filename, FileMode.OpenOrCreate)) {
                var formatter = new BinaryFormatter();
                formatter.Serialize(s, result);
            }
        }

        /// <summary>
        /// Returns a serialized result form the file
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static DLLResult UnserializeResult(string filename) {
            DLLResult result;
            using (var s = new FileStream(filename, FileMode.Open)) {
                var formatter = new BinaryFormatter();
                result = (DLLResult)formatter.Deserialize(s);
            }
            return result;
        }
    }


    /// <summary>
    /// 2 Dimensional point with double values
    /// </summary>
    public class DoublePoint{
        /// <summary>
        /// x value
        /// </summary>
        public double X { get; set; }
        /// <summary>
        /// y value
        /// </summary>
        public double Y { get; set; }

        /// <summary>
        /// Creates new point with given values
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        public DoublePoint(double x, double y) {
            X = x;
            Y = y;
        }
    }
}
