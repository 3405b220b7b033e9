using System;

namespace Meteonorm7.Helpers.Horicatcher
{
    public class Calculations
    {
        /// <summary>
        /// Calculates the azimuth of the panorama point.
        /// 
        /// HINT:
        /// the image provides the azimuth at least with horizontal resolution that's why there might be small deviations, use the exact correct azimuth for calculation of deviation.
        /// 
        /// </summary>
        /// <returns>azimuth in [-180,...,180].</returns>
        /// <param name="xPos">the xPos.</param>
        /// <param name="imageWidth">width of image in pixels.</param>
        /// <param name="northernHemisphere">whether it was taken in the northern hemisphere.</param>
        public static double CalculateAzimuthOfPanoramaPoint(double xPos, double imageWidth, Boolean northernHemisphere)
        {
            if (imageWidth < 0)
            {
                throw (new System.Exception("imageWidth must be positive."));
            }

            if (xPos < 0 || xPos > imageWidth)
            {
                throw (new System.Exception("xPos must be in [0,...,imageWidth]"));
            }

            double degreesFromLeftEdge = 360.0 / imageWidth * xPos;
            if (northernHemisphere)
            {
                return degreesFromLeftEdge - 180.0;
            }
            else
            {
                if (degreesFromLeftEdge <= 180.0)
                {
                    return degreesFromLeftEdge;
                }
                else
                {
                    return degreesFromLeftEdge - 360.0;
                }
            }
        }

        /// <summary>
        /// Calculates the north south deviation: alleged azimuth - correct azimuth.
        /// allegedAzimuth could be calculated with calculateAzimuthOfPanoramaPoint.
        /// </summary>
        /// <returns> returns nearest compass direction of camera offset. </returns>
        /// <param name="correctAzimuthSun">sun azimuth in [-180,...,180].</param>
        /// <param name="allegedAzimuthSun">sun azimuth in [-180,...,180].</param>
        /// <param name="northernHemisphere">whether it was taken in northern hemisphere.</param>
        public static int CalculateNorthSouthDeviation(double correctAzimuthSun, double allegedAzimuthSun, Boolean northernHemisphere)
        {

            if (correctAzimuthSun < -180 || correctAzimuthSun > 180 || allegedAzimuthSun < -180 || allegedAzimuthSun > 180)
            {
                throw (new System.Exception("sun azimuth must be in [-180,...,180]"));
            }

            if (northernHemisphere)
            {
                return (int)System.Math.Round(allegedAzimuthSun - correctAzimuthSun) % 360;
            }
            else
            {
                double allegedAzimuthSun360 = ConvertAzimuthTo360(allegedAzimuthSun, false);
                double correctAzimuthSun360 = ConvertAzimuthTo360(correctAzimuthSun, false);
                return (int)System.Math.Round(allegedAzimuthSun360 - correctAzimuthSun360) % 360;
            }
        }

        private static Double ConvertAzimuthTo360(double degrees, bool northernHemisphere)
        {

            if (degrees < -180 || degrees > 180)
            {
                throw (new System.Exception("degrees must be in [-180,...,180]"));
            }

            if (northernHemisphere)
            {
                return (degrees + 180) % 360;
            }
            else
            {
                if (degrees < 0)
                {
                    return (360 + degrees) % 360;
                }
                return degrees;
            }
        }
    }
}
