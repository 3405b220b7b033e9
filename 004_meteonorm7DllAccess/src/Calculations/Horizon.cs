/*
 * Computes a 360-entry skyline of horizon elevation angles around a site from a binary terrain
 * height tile. CalculateHorizonLine picks the tile file from the rounded coordinates and reads a
 * window of about 600 by 600 height cells centred on the site. It removes single-cell height
 * spikes, then casts one ray per degree of azimuth to find the steepest elevation angle and the
 * ray step where it occurs. The angle series then passes through the spike filters and through
 * NearHorizonFilter, which uses those step counts, and is returned as HorizonPoint values.
 */
using System;
using System.Collections.Generic;
using System.IO;
using meteonorm7DllAccess.Calculations.Helpers;

namespace meteonorm7DllAccess.Calculations
{
    internal sealed class Horizon
    {
        /// <summary>
        /// Throws when the tile file is missing, or when the filtered horizon never rises above
        /// minElevation degrees. ph is the viewpoint height compared against the cell heights, and
        /// is raised to the centre cell's height if it is lower.
        /// </summary>
        public static List<HorizonPoint> CalculateHorizonLine(double latitude, double longitude, double ph, string dataDirectory, int minElevation = 2)
        {
            var horizonLine = new List<HorizonPoint>();

            // Snaps the coordinate to the odd whole degree that names the tile. Latitude 46.3
            // gives floor(46.8 / 2) = 23, so lat = 45; latitude 47.6 gives floor(48.1 / 2) = 24,
            // so lat = 47.
            var lat = (2 * (Math.Floor((latitude + 0.5) / 2))) - 1;
            var lon = (2 * (Math.Floor((longitude + 0.5) / 2))) - 1;
            // Non-negative values are zero-padded to two digits and negative ones are not, so lat
            // 45 and lon 7 select the file dtm3_45_07.rdm.
            var lats = lat < 0 ? $"{lat:0}" : $"{lat:00}";
            var lons = lon < 0 ? $"{lon:0}" : $"{lon:00}";

            var dtmFilePath = Path.Combine(dataDirectory, $"dtm3_{lats}_{lons}.rdm");

            if (!File.Exists(dtmFilePath))
            {
                throw new Exception($"CalculateHorizonLine (Latlon: {lats}/{lons}) was unable to find the DTM file '{dtmFilePath}' and had to return NULL.");
            }

            // Cells per row shrink with the cosine of lat + 1, taken from degrees to radians,
            // while the row range below is capped at 3600.
            int gridWidth = (int)Math.Truncate(3601 * Math.Cos((lat + 1) / 57.296));
            int gridStartWidth = Math.Max(0, (int)((longitude - lon) * (gridWidth / 3d)) - 300);
            int gridEndWidth = Math.Min(gridWidth, (int)((longitude - lon) * (gridWidth / 3d)) + 300);
            // The window spans 300 cells on each side of the site's cell and is clipped to the
            // tile. Latitude 46.3 in tile 45 gives row 1.3 * 1200.3 = 1560, so rows 1260 to 1860;
            // the site is then at window index [300, 300].
            int gridStartHeight = Math.Max(0, (int)((latitude - lat) * 1200.3) - 300);
            int gridEndHeight = Math.Min(3600, (int)((latitude - lat) * 1200.3) + 300);
            int gridWidthInZzz = gridEndWidth - gridStartWidth;
            int gridHeightInZzz = gridEndHeight - gridStartHeight;

            // Indexed [column, row] within the window.
            var zzz = new short[gridWidthInZzz, gridHeightInZzz];

            // Read horizon from DTM file
            using (var bReader = new BinaryReader(File.OpenRead(dtmFilePath)))
            {
                // Heights are stored as two-byte integers, row after row, so each window row
                // starts gridWidth * 2 bytes after the previous one and needs one seek;
                // BinaryReader reads them little-endian.
                int firstRowByteOffset = (gridStartHeight * gridWidth + gridStartWidth) * 2;
                for (var yIndex = 0; yIndex < gridHeightInZzz; yIndex++)
                {
                    bReader.BaseStream.Seek(firstRowByteOffset + (yIndex * gridWidth * 2), SeekOrigin.Begin);

                    for (var xIndex = 0; xIndex < gridWidthInZzz; xIndex++)
                    {
                        zzz[xIndex, yIndex] = bReader.ReadInt16();
                    }
                }
            }

            // Terrain spikes are removed before the rays are cast, so a single bad cell cannot set
            // the horizon angle for a whole direction.
            SpikesFromShuttleDTMCorr(ref zzz, gridWidthInZzz, gridHeightInZzz);

            // Keeps the viewpoint from sitting below the ground of its own cell, which would give
            // nearby cells large positive angles.
            ph = Math.Max(ph, zzz[300, 300]);

            // Holds, per degree, the ray step where the highest angle was found; it sets how
            // widely NearHorizonFilter smooths that degree.
            var horizonDistance = new int[360];
            var horizon = FindHorizon(ref horizonDistance, 300, zzz, gridWidthInZzz, gridHeightInZzz, ph);

            // remove spikes:
            FilterSpike(ref horizon);

            // remove high horizon close to site:
            int HorizonMaxElevation = NearHorizonFilter(ref horizon, horizonDistance);

            // With the default minElevation of 2, a horizon whose highest filtered angle is 2° or
            // less is rejected by throwing.
            if (HorizonMaxElevation <= minElevation)
            {
                throw new Exception($"CalculateHorizonLine (Latlon: {lats}/{lons}) resulted on a horizon with max. elevation {HorizonMaxElevation}° and had to return NULL.");
            }

            // Entry i becomes X = i - 180, so entry 0 maps to -180 and entry 359 maps to 179; Y is
            // the angle in whole degrees.
            for (var i = 0; i < 360; i++)
            {
                // 360 degrees, then -180 degrees to 179 degrees
                horizonLine.Add(new HorizonPoint(i - 180, horizon[i]));
            }

            // returns ok
            return horizonLine;
        }

        /// <summary>
        /// Runs two in-place passes, first along columns and then along rows. A cell more than 300
        /// above both its neighbours in the pass direction becomes their truncated mean, so 100,
        /// 900, 140 turns the 900 into 120. Cells at the first and last index of the pass direction
        /// are left unchanged, and corrected values feed the later comparisons.
        /// </summary>
        private static void SpikesFromShuttleDTMCorr(ref short[,] zzz, int gridWidth, int gridHeight)
        {
            for (int i = 1; i < gridWidth - 1; i++)
            {
                for (int j = 0; j < gridHeight; j++)
                {
                    if ((zzz[i, j] - zzz[i - 1, j] > 300) && (zzz[i, j] - zzz[i + 1, j] > 300))
                    {
                        zzz[i, j] = (short)(0.5 * (zzz[i - 1, j] + zzz[i + 1, j]));
                    }
                }
            }

            // invert x, y
            for (int j = 1; j < gridHeight - 1; j++)
            {
                for (int i = 0; i < gridWidth; i++)
                {
                    if ((zzz[i, j] - zzz[i, j - 1] > 300) && (zzz[i, j] - zzz[i, j + 1] > 300))
                    {
                        zzz[i, j] = (short)(0.5 * (zzz[i, j - 1] + zzz[i, j + 1]));
                    }
                }
            }

            return;
        }

        /// <summary>
        /// For each whole degree i, steps radius 1 to numberOfPoints - 1 cells out from the window
        /// centre along the sine and cosine of the azimuth. It keeps the largest rounded elevation
        /// angle of the terrain above ph, together with the radius where that angle was found.
        /// Entries start at 0, so a direction with only negative angles stays at 0 with radius 0.
        /// Indices past the far edge of the window are clamped to the last cell.
        /// </summary>
        private static short[] FindHorizon(ref int[] horizonDistance, int numberOfPoints, short[,] zzz, int gridWidth, int gridHeight, double ph)
        {
            var horizon = new short[360];

            for (int i = 0; i < 360; i++)
            {
                double azimuth = Math.PI * i / 180;

                for (int radius = 1; radius < numberOfPoints; radius++)
                {
                    int dx = (int)Math.Round(radius * Math.Sin(azimuth) + numberOfPoints);
                    int dy = (int)Math.Round(radius * Math.Cos(azimuth) + numberOfPoints);
                    // Horizontal distance to the sampled cell: its cell offset from the centre
                    // scaled by 92.6.
                    double distance = 92.6 * Math.Sqrt(Math.Pow(dx - 300, 2) + Math.Pow(dy - 300, 2));
                    dx = Math.Min(dx, gridWidth - 1);
                    dy = Math.Min(dy, gridHeight - 1);

                    double elevationInDegrees = (180 * Math.Atan((zzz[dx, dy] - ph) / distance)) / Math.PI;

                    // Compares the unrounded angle with the stored rounded one. Only a larger
                    // angle updates both the angle and its radius, so among equal maxima the
                    // nearest radius is kept.
                    if (elevationInDegrees <= horizon[i])
                    {
                        continue;
                    }

                    horizon[i] = (short)Math.Round(elevationInDegrees);
                    horizonDistance[i] = radius;
                }
            }

            return horizon;
        }

        #region Spike filter
        /// <summary>
        /// Filters spikes of width 1, 2, 3, 4, 5 and then 4, 3, 2, 1, so narrow spikes left after
        /// the wide passes are checked again.
        /// </summary>
        private static void FilterSpike(ref short[] horizon)
        {
            FilterSpike1(ref horizon);
            FilterSpike234(ref horizon, 358, 2);
            FilterSpike234(ref horizon, 357, 3);
            FilterSpike234(ref horizon, 356, 4);
            FilterSpike5(ref horizon);
            FilterSpike234(ref horizon, 356, 4);
            FilterSpike234(ref horizon, 357, 3);
            FilterSpike234(ref horizon, 358, 2);
            FilterSpike1(ref horizon);

            return;
        }

        /// <summary>
        /// A degree more than 2° above both neighbours becomes their truncated mean, so 3, 9, 4
        /// turns the 9 into 3. Degrees 0 and 359 are never changed, and the array is not treated as
        /// circular.
        /// </summary>
        private static void FilterSpike1(ref short[] horizon)
        {
            for (int i=1; i<359; i++)
            {
                if ((horizon[i] - horizon[i - 1] > 2) && (horizon[i] - horizon[i + 1] > 2))
                {
                    horizon[i] = (short)(0.5 * (horizon[i - 1] + horizon[i + 1]));
                }
            }

            return;
        }

        /// <summary>
        /// Detects a run of n raised degrees. The run's first two entries must exceed the degree
        /// before it by more than n + 1, and its last two entries must exceed the degree after it
        /// by the same margin. maxDeg = 360 - n keeps i + n inside the array. For n = 2, the values
        /// 2, 8, 9, 3 match at i = 1, and AdjustHorizon sets both 8 and 9 to 2.
        /// </summary>
        private static void FilterSpike234(ref short[] horizon, int maxDeg, int n) // 1,2-Spike mit Länge 2)
        {
            for (int i = 1; i < maxDeg; i++)
            {
                bool isSpike = (
                        ((horizon[i] - horizon[i - 1]) > (n + 1))
                    &&  ((horizon[i + 1] - horizon[i - 1]) > (n + 1))
                    &&  ((horizon[i + (n - 2)] - horizon[i + n]) > (n + 1))
                    &&  ((horizon[i + (n - 1)] - horizon[i + n]) > (n + 1))
                );

                if (isSpike)
                {
                    AdjustHorizon(ref horizon, i, n);
                    // Together with the loop's i++, resumes at i + n, the degree right after the
                    // run.
                    i += n - 1;
                }
            }

            return;
        }

        /// <summary>
        /// Applies the same test to a run of five degrees with a fixed margin of more than 6°. The
        /// first three entries must exceed the degree before the run, and the last three must
        /// exceed the degree after it. The loop stops at 354, so i + 5 stays in range.
        /// </summary>
        private static void FilterSpike5(ref short[] horizon)
        {
            for (int i = 1; i < 355; i++)
            {
                bool isSpike = (
                        ((horizon[i] - horizon[i - 1]) > 6) 
                    &&  ((horizon[i + 1] - horizon[i - 1]) > 6) 
                    &&  ((horizon[i + 2] - horizon[i - 1]) > 6)
                    &&  ((horizon[i + 2] - horizon[i + 5]) > 6) 
                    &&  ((horizon[i + 3] - horizon[i + 5]) > 6) 
                    &&  ((horizon[i + 4] - horizon[i + 5]) > 6)
                );

                if (isSpike)
                {
                    AdjustHorizon(ref horizon, i, 5);
                    //add + (n-1) because in adjust we adjust i+1
                    i += 4;
                }
            }

            return;
        }

        // avoid use of start index which contains "high space" 
        private static void AdjustHorizon(ref short[] horizon, int deg, int n)
        {
            // Sets the run's first entry to the truncated mean of the degree before it and the
            // degree two after its start. That value is then copied over the remaining n - 1
            // entries.
            horizon[deg] = (short)(0.5 * (horizon[deg - 1] + horizon[deg + 2]));
            for (int i = 1; i < n; i++)
            {
                horizon[deg + i] = horizon[deg];
            }

            return;
        }
        #endregion

        /// <summary>
        /// Smooths degrees whose highest point lies close to the site, with a wider moving average
        /// the closer it is. Returns the largest angle after smoothing among degrees 1 to 358.
        /// </summary>
        private static int NearHorizonFilter(ref short[] horizon, int[] horizonDistance)
        {
            int HorizonMaxElevation = 0;
            // The averages read from this unfiltered copy, so neighbours that are already smoothed
            // do not feed into later averages.
            var horizonTmp = (short[])horizon.Clone();

            // The maximum is taken in the loop's iterator, after the body, so it sees each
            // degree's smoothed value. Degrees 0 and 359 are neither smoothed nor counted.
            for (var i = 1; i < 359; HorizonMaxElevation = Math.Max(HorizonMaxElevation, horizon[i]), i++)
            {
                if ((i > 5) && (i < 355))
                {
                    // Radius 1 averages 11 degrees (±5), radius 2 averages ±4, radii 3–4 average
                    // ±3, 5–8 average ±2 and 9–12 average ±1. Farther radii, and radius 0, leave
                    // the angle unchanged. Limiting i to 6..354 keeps the ±5 window inside the
                    // array.
                    switch (horizonDistance[i])
                    {
                        case 1:
                            horizon[i] = AverageHorizon(horizonTmp, i, 5);
                            break;
                        case 2:
                            horizon[i] = AverageHorizon(horizonTmp, i, 4);
                            break;
                        case 3:
                        case 4:
                            horizon[i] = AverageHorizon(horizonTmp, i, 3);
                            break;
                        case 5:
                        case 6:
                        case 7:
                        case 8:
                            horizon[i] = AverageHorizon(horizonTmp, i, 2);
                            break;
                        case 9:
                        case 10:
                        case 11:
                        case 12:
                            horizon[i] = AverageHorizon(horizonTmp, i, 1);
                            break;
                        default:
                            break;
                    }
                }
                else if (horizonDistance[i] < 9)
                {
                    // Near the ends only a ±1 window fits; it applies to every radius below 9,
                    // including 0.
                    horizon[i] = AverageHorizon(horizonTmp, i, 1);
                }
            }

            return HorizonMaxElevation;
        }

        /// <summary>
        /// Averages the 2 * length + 1 entries centred on center and rounds to the nearest whole
        /// degree, ties going to even. For example, 2, 4, 7 with length 1 gives 13 / 3 = 4.33, so
        /// 4. The caller must keep the window inside the array.
        /// </summary>
        private static short AverageHorizon(short[] horizon, int center, int length)
        {
            var num = 0;
            for (int i = center - length; i <= center + length; i++)
            {
                num += horizon[i];
            }

            return (short)Math.Round(num / (2 * length + 1d));
        }
    }
}
