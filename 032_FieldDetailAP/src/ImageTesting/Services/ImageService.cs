using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;

namespace ImageTesting.Services
{
    /// <summary>
    /// Draws overlays straight into a packed 24-bit pixel buffer, 3 bytes per pixel written in R,
    /// G, B order. No writes are bounds-checked, so points or jaw edges outside the image throw
    /// IndexOutOfRangeException.
    /// </summary>
    public static class ImageService
    {
        /// <summary>
        /// Loops through the contour points and updates image_bytes to contain the color given by tColor array.
        /// Points are in the isocenter frame. Automatically connects line of a contour point to the next line based on the
        /// resolution provided.
        /// </summary>
        /// <param name="contourPoints"></param>
        /// <param name="xSize"></param>
        /// <param name="ySize"></param>
        /// <param name="xRes"></param>
        /// <param name="yRes"></param>
        /// <param name="tColor"></param>
        /// <param name="image_bytes"></param>
        public static void AddContourToImage(Point[][] contourPoints, int xSize, int ySize, double xRes, double yRes, int stride, Color tColor, ref byte[] image_bytes)
        {
            foreach (var contour in contourPoints)
            {
                // Counter, previous x and previous y are reset for each contour, so no line is
                // drawn from the end of one contour to the start of the next.
                int lineCounter = 0;
                int prevX = 0;
                int prevY = 0;

                foreach (var point in contour)
                {
                    // Convert from physical distance to pixel
                    int xProc = xSize / 2 + Convert.ToInt32(Math.Round(point.X / xRes));
                    // Image rows grow downward and physical Y grows upward, hence the subtraction.
                    // Example: ySize 512, yRes 2, point.Y 10 gives row 256 - 5 = 251.
                    int yProc = ySize / 2 - Convert.ToInt32(Math.Round(point.Y / yRes));

                    // Draw line between contour points to avoid gaps
                    // Start with vertical and horizontal lines
                    if (lineCounter > 0)
                    {
                        int height = Math.Abs(prevY - yProc);
                        int width = Math.Abs(prevX - xProc);

                        // This is the number of columns stepped per row. With no vertical change,
                        // the whole width becomes the step count. Example: width 6 and height 3
                        // give 2 columns per row.
                        double slope = height == 0 ? width : (double)width / (double)height;
                        
                        int yPosHigh = prevY > yProc ? yProc : prevY;
                        int yPosLow = prevY > yProc ? prevY : yProc;
                        // Despite the names, xPosHigh is the smaller x of the two points, and
                        // xPosLow starts there and moves along as rows advance.
                        int xPosHigh = prevX > xProc ? xProc : prevX;
                        int xPosLow = xPosHigh;
                        int xPosCon = prevX > xProc ? prevX : xProc;

                        if (yProc == prevY)
                        {
                            for (int dx = xPosLow; dx <= xPosCon; dx++)
                            {
                                // Byte offset is row times stride plus column times 3. It depends
                                // on the caller passing a stride that matches this 3-byte layout.
                                int x = yProc * stride + dx * 3;

                                // Correction to ensure pixel start at correct iteration
                                if (x % 3 == 1) { x -= 1; }
                                else if (x % 3 == 2) { x += 1; }

                                image_bytes[x] = tColor.R;
                                image_bytes[x + 1] = tColor.G;
                                image_bytes[x + 2] = tColor.B;
                            }
                        }
                        else
                        {
                            int i = 0;
                            // Rows are walked from the upper point to the lower one, always moving
                            // right from the smaller x. When the upper point is the right one, the
                            // rows are mirrored so the line follows the segment's actual slope.
                            bool mirror = (prevY > yProc ? xProc : prevX) > xPosHigh;
                            for (int dy = yPosHigh; dy <= yPosLow; dy++)
                            {
                                for (int dx = xPosLow; dx <= xPosLow + slope; dx++)
                                {
                                    int x = (mirror ? yPosHigh + yPosLow - dy : dy) * stride + dx * 3;

                                    // Correction to ensure pixel start at correct iteration
                                    if (x % 3 == 1) { x -= 1; }
                                    else if (x % 3 == 2) { x += 1; }

                                    image_bytes[x] = tColor.R;
                                    image_bytes[x + 1] = tColor.G;
                                    image_bytes[x + 2] = tColor.B;
                                }
                                // The first two rows both start at xPosHigh, because i is 0 on the
                                // first update. Later rows start round(i times slope) columns
                                // further right.
                                xPosLow = Convert.ToInt32(Math.Round(xPosHigh + slope * i));
                                i++;
                            }
                        }
                    }

                    // Only the stored previous point is clamped into the image. The current point
                    // is used unclamped when it is drawn.
                    prevX = xProc < 0 ? 0 : xProc >= xSize ? xSize - 1 : xProc;
                    prevY = yProc < 0 ? 0 : yProc >= ySize ? ySize - 1 : yProc;
                    lineCounter++;
                }
            }
        }

        /// <summary>
        /// Takes jaw positions in terms of mm distance from isocenter, adjusts for collimator angle and plots them
        /// on the background image given.
        /// </summary>
        /// <param name="jawPositions"></param>
        /// <param name="collAngle"></param>
        /// <param name="xSize"></param>
        /// <param name="ySize"></param>
        /// <param name="xRes"></param>
        /// <param name="yRes"></param>
        /// <param name="stride"></param>
        /// <param name="image_bytes"></param>
        public static void AddJawOnImage(VRect<double> jawPositions, double collAngle, int xSize, int ySize, double xRes, double yRes, int stride, ref byte[] image_bytes)
        {
            // New coordinates accounting for collimator angle
            // I am approximating the diagonal lines of the rectantle
            // i.e., I do not recalculate pixel positions as I travel across changing values for collimator angle
            double xPos1 = jawPositions.X1 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y2 * Math.Sin((collAngle * Math.PI) / 180);
            // Each edge endpoint is a jaw corner rotated by the collimator angle: x' = x cos(a) -
            // y sin(a), y' = x sin(a) + y cos(a). Angles are converted from degrees.
            double xPos2 = jawPositions.X2 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y2 * Math.Sin((collAngle * Math.PI) / 180);
            double yPos1 = jawPositions.X1 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y2 * Math.Cos((collAngle * Math.PI) / 180);
            double yPos2 = jawPositions.X2 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y2 * Math.Cos((collAngle * Math.PI) / 180);

            int xProc1 = xSize / 2 + Convert.ToInt32(Math.Round(xPos1 / xRes));
            int xProc2 = xSize / 2 + Convert.ToInt32(Math.Round(xPos2 / xRes));
            int yProc1 = ySize / 2 - Convert.ToInt32(Math.Round(yPos1 / yRes));
            int yProc2 = ySize / 2 - Convert.ToInt32(Math.Round(yPos2 / yRes));

            // Horizontal
            for (int i = 0; i <= 100; i++)
            {
                // Each edge is sampled at 100 evenly spaced steps, not drawn pixel by pixel, so
                // gaps can appear on edges longer than about 100 pixels.
                int x = Convert.ToInt32(xProc1 + i * ((xProc2 - xProc1) / 100.0));
                int y = Convert.ToInt32(yProc1 + i * ((yProc2 - yProc1) / 100.0));

                // Jaw edges are written as bytes 255, 255, 0 in R, G, B order.
                int pixel = y * stride + x * 3;

                // Correction to ensure pixel start at correct iteration
                if (pixel % 3 == 1) { pixel -= 1; }
                else if (pixel % 3 == 2) { pixel += 1; }

                image_bytes[pixel] = Convert.ToByte(255);
                image_bytes[pixel + 1] = Convert.ToByte(255);
                image_bytes[pixel + 2] = Convert.ToByte(0);
            }

            //// Verticle X~1
            xPos1 = jawPositions.X2 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y2 * Math.Sin((collAngle * Math.PI) / 180);
            xPos2 = jawPositions.X2 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y1 * Math.Sin((collAngle * Math.PI) / 180);
            yPos1 = jawPositions.X2 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y2 * Math.Cos((collAngle * Math.PI) / 180);
            yPos2 = jawPositions.X2 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y1 * Math.Cos((collAngle * Math.PI) / 180);

            int xProc3 = xSize / 2 + Convert.ToInt32(Math.Round(xPos1 / xRes));
            int xProc4 = xSize / 2 + Convert.ToInt32(Math.Round(xPos2 / xRes));
            int yProc3 = ySize / 2 - Convert.ToInt32(Math.Round(yPos1 / yRes));
            int yProc4 = ySize / 2 - Convert.ToInt32(Math.Round(yPos2 / yRes));

            // This loop and the next two stop at i < 100, so their final endpoint is left for the
            // following edge's start to cover.
            for (int i = 0; i < 100; i++)
            {
                int x = Convert.ToInt32(xProc3 + i * ((xProc4 - xProc3) / 100.0));
                int y = Convert.ToInt32(yProc3 + i * ((yProc4 - yProc3) / 100.0));

                int pixel = y * stride + x * 3;

                // Correction to ensure pixel start at correct iteration
                if (pixel % 3 == 1) { pixel -= 1; }
                else if (pixel % 3 == 2) { pixel += 1; }

                image_bytes[pixel] = Convert.ToByte(255);
                image_bytes[pixel + 1] = Convert.ToByte(255);
                image_bytes[pixel + 2] = Convert.ToByte(0);
            }

            //// Horizontal X~1
            xPos1 = jawPositions.X2 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y1 * Math.Sin((collAngle * Math.PI) / 180);
            xPos2 = jawPositions.X1 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y1 * Math.Sin((collAngle * Math.PI) / 180);
            yPos1 = jawPositions.X2 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y1 * Math.Cos((collAngle * Math.PI) / 180);
            yPos2 = jawPositions.X1 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y1 * Math.Cos((collAngle * Math.PI) / 180);

            int xProc5 = xSize / 2 + Convert.ToInt32(Math.Round(xPos1 / xRes));
            int xProc6 = xSize / 2 + Convert.ToInt32(Math.Round(xPos2 / xRes));
            int yProc5 = ySize / 2 - Convert.ToInt32(Math.Round(yPos1 / yRes));
            int yProc6 = ySize / 2 - Convert.ToInt32(Math.Round(yPos2 / yRes));

            for (int i = 0; i < 100; i++)
            {
                int x = Convert.ToInt32(xProc5 + i * ((xProc6 - xProc5) / 100.0));
                int y = Convert.ToInt32(yProc5 + i * ((yProc6 - yProc5) / 100.0));

                int pixel = y * stride + x * 3;

                // Correction to ensure pixel start at correct iteration
                if (pixel % 3 == 1) { pixel -= 1; }
                else if (pixel % 3 == 2) { pixel += 1; }

                image_bytes[pixel] = Convert.ToByte(255);
                image_bytes[pixel + 1] = Convert.ToByte(255);
                image_bytes[pixel + 2] = Convert.ToByte(0);
            }

            //// Verticle X1
            xPos1 = jawPositions.X1 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y1 * Math.Sin((collAngle * Math.PI) / 180);
            xPos2 = jawPositions.X1 * Math.Cos((collAngle * Math.PI) / 180) - jawPositions.Y2 * Math.Sin((collAngle * Math.PI) / 180);
            yPos1 = jawPositions.X1 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y1 * Math.Cos((collAngle * Math.PI) / 180);
            yPos2 = jawPositions.X1 * Math.Sin((collAngle * Math.PI) / 180) + jawPositions.Y2 * Math.Cos((collAngle * Math.PI) / 180);

            int xProc7 = xSize / 2 + Convert.ToInt32(Math.Round(xPos1 / xRes));
            int xProc8 = xSize / 2 + Convert.ToInt32(Math.Round(xPos2 / xRes));
            int yProc7 = ySize / 2 - Convert.ToInt32(Math.Round(yPos1 / yRes));
            int yProc8 = ySize / 2 - Convert.ToInt32(Math.Round(yPos2 / yRes));

            for (int i = 0; i < 100; i++)
            {
                int x = Convert.ToInt32(xProc7 + i * ((xProc8 - xProc7) / 100.0));
                int y = Convert.ToInt32(yProc7 + i * ((yProc8 - yProc7) / 100.0));

                int pixel = y * stride + x * 3;

                // Correction to ensure pixel start at correct iteration
                if (pixel % 3 == 1) { pixel -= 1; }
                else if (pixel % 3 == 2) { pixel += 1; }

                image_bytes[pixel] = Convert.ToByte(255);
                image_bytes[pixel + 1] = Convert.ToByte(255);
                image_bytes[pixel + 2] = Convert.ToByte(0);
            }

            // Isocenter Circle
            for (int i = 0; i < 360; i++)
            {
                // The radius is 1 in physical units divided by the resolution, so it is only a few
                // pixels wide. Unlike the other points, y here is added rather than subtracted,
                // but the circle is symmetric so the result is the same.
                int y = ySize / 2 + Convert.ToInt32(Math.Round(Math.Sin(i * Math.PI / 180) / yRes));
                int x = xSize / 2 + Convert.ToInt32(Math.Round(Math.Cos(i * Math.PI / 180) / xRes));

                int pixel = y * stride + x * 3;

                // Correction to ensure pixel start at correct iteration
                if (pixel % 3 == 1) { pixel -= 1; }
                else if (pixel % 3 == 2) { pixel += 1; }

                image_bytes[pixel] = Convert.ToByte(255);
                image_bytes[pixel + 1] = Convert.ToByte(0);
                image_bytes[pixel + 2] = Convert.ToByte(0);
            }
        }
    }
}
