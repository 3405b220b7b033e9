/*
 * Unwraps the circular region of a photo, given by a centre and radius in pixels, into a panorama
 * whose x axis is azimuth and whose y axis is elevation, at resolution pixels per degree. A single
 * convert call does all the work in three passes. It copies the square around the circle into
 * channel arrays, then maps each pixel to an azimuth and elevation bin while summing its colour,
 * then averages the bins into the output bitmap, which it saves as JPEG. A pending cancellation in
 * any pass ends the call with null.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Helpers.Horicatcher
{
    public class HoricatcherConverter
    {
        private string inputfile;
        private string outputfile;

        private int centerX;
        private int centerY;
        private int radius;
        private int northSouthDeviation;
        private int elevation;

        /// <summary>
        /// Bins per degree; sets the output to 360 * resolution by 90 * resolution pixels, 2880 by
        /// 720 at 8, and scales both bin indices.
        /// </summary>
        private int resolution = 8; //8 means 1/8<-0.12 deg resolution // originally 4

        /// <summary>
        /// Divided by the scaled radius r to give beta; since r never exceeds re inside the circle,
        /// beta is at least 0.45 / 0.1125 = 4, so beta squared minus 7 stays positive.
        /// </summary>
        private const float ff = 0.45f; // original camera distance. ff how much it's further in the vertical direction/x
        private const float radiusMirror = 5.0f; // radius of mirror [cm]
        private const float ss = 20.0f; // camera high above ground

        /// <summary>
        /// Set only when saving the output fails, just before the exception is rethrown.
        /// </summary>
        public string errorMessage;

        private int cameraAziOffset;

        /// <summary>
        /// Only stores the settings, so a missing input file surfaces in convert. The two azimuth
        /// shifts are in degrees, and elevation is the lowest elevation in degrees kept in the
        /// output.
        /// </summary>
        public HoricatcherConverter(string inputfile, string outputfile, int centerX, int centerY, int radius, int northSouthDeviation, int cameraAziOffset, int elevation = 0)
        {
            this.inputfile = inputfile;
            this.outputfile = outputfile;
            this.centerX = centerX;
            this.centerY = centerY;
            this.radius = radius;
            this.northSouthDeviation = northSouthDeviation;
            this.cameraAziOffset = cameraAziOffset;
            this.elevation = elevation;
        }

        /// <summary>
        /// Returns outputfile on success, or null when cancelled through backgroundWorker, also
        /// setting eventArgs.Cancel. The worker needs WorkerReportsProgress enabled, since
        /// ReportProgress throws otherwise.
        /// </summary>
        public string convert(BackgroundWorker backgroundWorker = null, DoWorkEventArgs eventArgs = null)
        {
            if (backgroundWorker != null)
            {
                backgroundWorker.ReportProgress(1, "Working...");
            }

            int width = this.resolution * 360;
            int height = this.resolution * 90;
            // Per-bin channel sums in the order A, R, G, B, matching Color.FromArgb; nTemp counts
            // the source pixels in each bin for averaging.
            int[,,] rgbaTemp = new int[width, height, 4];
            int[,] nTemp = new int[width, height];

            Bitmap image = new Bitmap(inputfile);
            int imgW = image.Width;
            int imgH = image.Height;

            Bitmap template = new Bitmap(width, height);

            // Bounds of the square around the circle; Bitmap.GetPixel throws if any part of it
            // lies outside the input image.
            int cxl = centerX - radius;
            int cxr = centerX + radius;
            int cyt = centerY - radius;
            int cyb = centerY + radius;

            byte[,] tmpR = new byte[cxr - cxl + 1, cyb - cyt + 1];
            byte[,] tmpG = new byte[cxr - cxl + 1, cyb - cyt + 1];
            byte[,] tmpB = new byte[cxr - cxl + 1, cyb - cyt + 1];
            byte[,] tmpA = new byte[cxr - cxl + 1, cyb - cyt + 1];
            // Negative step of about a sixtieth of the square's width: with radius 600 it is -20,
            // and imgX % -20 == 0 every 20 columns, giving about 60 progress reports.
            int rowStep = (int)((cxl - cxr) / (float)60);
            int workingCounter = 0;

            for (int imgX = cxl; imgX < cxr; imgX++)
            {
                for (int imgY = cyt; imgY < cyb; imgY++)
                {
                    Color tmpColor = image.GetPixel(imgX, imgY);
                    tmpR[imgX - cxl, imgY - cyt] = tmpColor.R;
                    tmpG[imgX - cxl, imgY - cyt] = tmpColor.G;
                    tmpB[imgX - cxl, imgY - cyt] = tmpColor.B;
                    tmpA[imgX - cxl, imgY - cyt] = tmpColor.A;
                }

                if (backgroundWorker != null)
                {
                    if (imgX % rowStep == 0)
                    {
                        workingCounter++;
                        backgroundWorker.ReportProgress(workingCounter, "Working...");
                    }

                    if (backgroundWorker.CancellationPending)
                    {
                        if (eventArgs != null)
                        {
                            eventArgs.Cancel = true;
                        }

                        return null;
                    }
                }
            }

            double px, py, r, rad, beta;
            double re;
            re = 0.1125f;

            long pixelCount = 0;
            // Passes two and three each report about 20 more times, taking the counter from 60 to
            // 80 and from 80 to 100.
            rowStep = (cxl - cxr) / 20;
            workingCounter = 60;

            for (int imgX = cxl; imgX < cxr; imgX++)
            {
                for (int imgY = cyt; imgY < cyb; imgY++)
                {
                    px = centerX - imgX;
                    py = centerY - imgY;
                    // Distance from the centre in pixels, scaled so the circle's edge maps to re;
                    // with radius 600, a pixel 300 pixels out gets r = 0.05625.
                    r = Math.Sqrt(Math.Pow(px, 2) + Math.Pow(py, 2)) * (re / radius); //in fact RESOLUTION
                    double fi = 0;
                    if (r > 0)
                    {
                        beta = ff / r;
                        // Pixels beyond the circle get rad -1, which fails the later elevation
                        // test for any elevation of 0 or more, so they are dropped.
                        if (r > re)
                        {
                            rad = -1;
                        }
                        else if (r > 0)
                        {
                            // Turns r into an elevation rad in radians. Worked at r = 0.05625:
                            // beta 8 gives d2 = sqrt(57) = 7.550. The larger root, 77.7, exceeds
                            // radiusMirror, so g1 = 0.450 / 0.2 = 2.251. Then d = atan(0.450) =
                            // 0.423 and beta2 = atan(0.125) = 0.124, so rad = 1.5708 - 0.846 -
                            // 0.124 = 0.600, about 34.4 degrees.
                            double beta2 = Math.Atan((1) / beta);
                            double d2 = Math.Sqrt(Math.Pow(beta, 2) + -7.0);
                            double g1 = (Math.Abs(beta + d2)) / (2 * 0.1);
                            // The smaller root is tried when the larger one exceeds radiusMirror.
                            // At the edge, beta 4 and d2 3 give 35 and then 5, so rad =
                            // -atan(0.25) = -0.245, about -14 degrees.
                            if (g1 > radiusMirror)
                            {
                                g1 = (Math.Abs(beta - d2)) / (2 * 0.1);
                            }

                            if (g1 > radiusMirror)
                            {
                                rad = -1;
                            }
                            else
                            {
                                double d = Math.Atan(2 * 0.1 * g1);
                                rad = 1.5708 - 2 * d - beta2;
                            }
                        }
                        else
                        {
                            rad = 1.5708;
                        }

                        // The azimuth fi is worked out only for pixels above the elevation cutoff;
                        // 57.2958 converts radians to degrees.
                        if (((rad * 57.2958f) > (this.elevation)))
                        {
                            // fi is the angle of the offset (px, py), where px is positive left of
                            // the centre and py positive above it. Below the centre is 0, above is
                            // 180 and the left side runs from 180 to 360. Below-right pixels come
                            // out between 360 and 450 and are reduced later; px = py = -10 gives
                            // 405, which becomes 45.
                            if (py != 0)
                            {
                                if (px < 0)
                                {
                                    if (py > 0)
                                    {
                                        fi = 180 + 57.2958f * Math.Atan((px) / (py));
                                    }
                                    else
                                    {
                                        fi = 57.2958f * Math.Atan((px) / (py)) + 360;
                                    }
                                }
                                else if (px == 0)
                                {
                                    if (py > 0)
                                    {
                                        fi = 180;
                                    }
                                    else
                                    {
                                        fi = 0;
                                    }
                                }
                                else if (py > 0)
                                {
                                    fi = 180 + 57.2958f * Math.Atan((px) / (py));
                                }
                                else
                                {
                                    fi = 57.2958f * Math.Atan((px) / (py));
                                }
                            }
                            else
                            {
                                // With py zero the inner py > 0 test is false, so every pixel on
                                // the centre's row gets azimuth 0 and rad 0.
                                if (py > 0)
                                {
                                    fi = 90;
                                }
                                else
                                {
                                    fi = 0;
                                    rad = 0;
                                }
                            }

                            //convert fi -180 to 180 to fi 0 to 360.0 now fi in region [0,360[
                            if (fi < 0)
                            {
                                fi += 360;
                            }
                        }
                    }
                    else
                    {
                        // The centre pixel gets rad just above a quarter turn and fi 0, so for any
                        // elevation up to 90 it passes the test and is clamped into the top row.
                        beta = -99;
                        rad = 1.5728;
                        fi = 0f;
                    }

                    if (rad >= (elevation / 57.2958f))
                    {
                        pixelCount++;

                        // Rounds to the nearest bin, counted up from the cutoff; 34.38 degrees
                        // with elevation 0 and resolution 8 gives 275.0 + 0.5, which floors to
                        // 275.
                        int elevationIndex = (int)Math.Floor((this.resolution) * (57.2958f * rad - this.elevation) + 0.5);
                        fi = fi + cameraAziOffset;
                        if (fi > 360)
                        {
                            fi -= 360;
                        }
                        if (fi < 0)
                        {
                            fi += 360;
                        }

                        // Example: fi 45 with deviation 10 gives bin 440, and fi 360 gives 2880,
                        // which the next check wraps to 0.
                        int azimuthIndex = (int)Math.Floor((this.resolution) * ((fi) + (this.northSouthDeviation)) + 0.5);

                        if (azimuthIndex >= (360 * this.resolution))
                        {
                            azimuthIndex -= (360 * this.resolution);
                        }
                        if (azimuthIndex < 0)
                        {
                            azimuthIndex += (360 * this.resolution);
                        }
                        // Rows from (90 - elevation) * resolution upward are never filled, so they
                        // stay empty when elevation is positive.
                        if (elevationIndex > (90 - this.elevation) * this.resolution - 1)
                        {
                            elevationIndex = (90 - this.elevation) * this.resolution - 1;
                        }

                        if (elevationIndex < 0)
                        {
                            elevationIndex = 0;
                        }

                        if (azimuthIndex > (360 * this.resolution - 1))
                        {
                            azimuthIndex = (360 * this.resolution - 1);
                        }

                        rgbaTemp[azimuthIndex, elevationIndex, 0] += tmpA[imgX - cxl, imgY - cyt];
                        rgbaTemp[azimuthIndex, elevationIndex, 1] += tmpR[imgX - cxl, imgY - cyt];
                        rgbaTemp[azimuthIndex, elevationIndex, 2] += tmpG[imgX - cxl, imgY - cyt];
                        rgbaTemp[azimuthIndex, elevationIndex, 3] += tmpB[imgX - cxl, imgY - cyt];
                        nTemp[azimuthIndex, elevationIndex] += 1;
                    }
                }

                if (backgroundWorker != null)
                {
                    if (imgX % rowStep == 0)
                    {
                        workingCounter++;
                        backgroundWorker.ReportProgress(workingCounter, "Working...");
                    }

                    if (backgroundWorker.CancellationPending)
                    {
                        if (eventArgs != null)
                        {
                            eventArgs.Cancel = true;
                        }
                        return null;
                    }
                }
            }

            Color pixelBuffer = System.Drawing.Color.FromArgb(0, 0, 0, 0);
            int y1 = 0;
            int y2 = 90 * resolution;
            int x1 = 0;
            int x2 = 360 * resolution;

            rowStep = (y1 - y2) / 20;
            workingCounter = 80;
            for (int deltaY = y1; deltaY < y2; deltaY++)
            {
                if (backgroundWorker != null)
                {
                    if (deltaY % rowStep == 0)
                    {
                        workingCounter++;
                        backgroundWorker.ReportProgress(workingCounter, "Working...");
                    }

                    if (backgroundWorker.CancellationPending)
                    {
                        if (eventArgs != null)
                        {
                            eventArgs.Cancel = true;
                        }
                        return null;
                    }
                }

                for (int deltaX = x1; deltaX < x2; deltaX++)
                {
                    // Integer division truncates each average; empty bins become transparent
                    // black.
                    if (nTemp[deltaX, deltaY] > 0)
                    {
                        for (int icol = 0; icol <= 3; icol++)
                        {
                            rgbaTemp[deltaX, deltaY, icol] /= nTemp[deltaX, deltaY];
                        }
                    }
                    else
                    {
                        for (int icol = 0; icol <= 3; icol++)
                        {
                            rgbaTemp[deltaX, deltaY, icol] = 0;
                        }
                    }

                    Color tmpPixel = System.Drawing.Color.FromArgb(rgbaTemp[deltaX, deltaY, 0], rgbaTemp[deltaX, deltaY, 1], rgbaTemp[deltaX, deltaY, 2], rgbaTemp[deltaX, deltaY, 3]);
                    // The output is mirrored on both axes, so elevation rises toward the top and
                    // azimuth bin 0 sits at the right edge. The first pixel seeds pixelBuffer
                    // without the gap fill.
                    if ((deltaX == 0) && (deltaY == 0))
                    {
                        template.SetPixel((360 * resolution - 1) - deltaX, (90 * resolution - 1) - deltaY, tmpPixel);
                        pixelBuffer = tmpPixel;
                    }
                    else
                    {
                        // A nearly black pixel, with every channel under 10, takes the colour of
                        // the previously written pixel if that one has any channel over 20.
                        // pixelBuffer carries over from the end of one row to the start of the
                        // next.
                        if ((tmpPixel.R < 10) && (tmpPixel.G < 10) && (tmpPixel.B < 10))
                        {
                            if ((pixelBuffer.R > 20) || (pixelBuffer.G > 20) || (pixelBuffer.B > 20))
                            {
                                tmpPixel = pixelBuffer;
                            }
                        }

                        template.SetPixel((360 * resolution - 1) - deltaX, (90 * resolution - 1) - deltaY, tmpPixel);
                        pixelBuffer = tmpPixel;
                    }
                }
            }

            // The file is always written as JPEG, whatever the extension of outputfile; template
            // is disposed only when saving succeeds.
            try
            {
                template.Save(this.outputfile, ImageFormat.Jpeg);
                template.Dispose();
            }
            catch (System.Exception ex)
            {
                this.errorMessage = "output image could not be saved.";
                Logger.Exception(ex);
                throw ex;
            }

            return this.outputfile;
        }
    }
}
