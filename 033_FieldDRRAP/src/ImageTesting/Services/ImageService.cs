/*
 * Draws straight-line outlines into an Rgb24 byte buffer in place. Points are measured from the
 * image centre and divided by the pixel resolution, with y flipped so positive values go up the
 * image. AddContourToImage joins consecutive points of each contour in a structure's colour,
 * filling a run of pixels per row. AddJawOnImage rotates the jaw rectangle by the collimator
 * angle, traces its four edges in yellow by sampling along each edge, and marks a small red circle
 * at the centre. Both need the caller's stride.
 */
using System;
using System.Windows;
using CYNOTEC.TPS.Common.Model.Types;
using System.Windows.Media;

namespace ImageTesting.Services
{
    public static class ImageService
    {
        //ImageOrigin is in top left corner of image
        //Renders image with first pixel being top left corner
        public static void AddContourToImage(Point[][] contourPoints, int xSize, int ySize, double xRes, double yRes, int stride, Color tColor, ref byte[] image_bytes)
        {
            // Drawing restarts for each inner array, so no line joins one array to the next, and
            // none joins an array's last point back to its first.
            foreach (Point[] pArray in contourPoints)
            {
                int i = 0; //index of current point
                int previousX = 0;
                int previousY = 0;

                foreach (Point p in pArray)
                {
                    // With xSize 512, xRes 0.5 and point (10, 10), currentX = 256 + 20 = 276 and
                    // currentY = 256 − 20 = 236.
                    int currentX = ((xSize / 2) + Convert.ToInt32(Math.Round(p.X / xRes)));
                    int currentY = ((ySize / 2) - Convert.ToInt32(Math.Round(p.Y / yRes)));

                    int count = 0;

                    // A segment is drawn only from the second point on, and only when the current
                    // point lies strictly inside the image; row 0 and column 0 count as outside.
                    if (i > 0 && currentY > 0 && currentX > 0 && currentY < ySize && currentX < xSize)
                    {
                        int y_dist = Math.Abs(previousY - currentY);
                        int x_dist = Math.Abs(previousX - currentX);

                        // Slope is columns per row; y_dist is nonzero wherever slope is used,
                        // because equal rows take the horizontal branch.
                        double slope = y_dist == 0 ? x_dist : ((double)x_dist / (double)y_dist);

                        int startY = previousY > currentY ? currentY : previousY;
                        int endY = previousY > currentY ? previousY : currentY;

                        int startx = (previousX > currentX) ? currentX : previousX;
                        int tmpStartX = startx;
                        int endx = previousX > currentX ? previousX : currentX;


                        if (currentY == previousY)
                        {
                            for (int j = tmpStartX; j <= endx; j++)
                            {

                                // Rows are stride bytes apart and pixels three bytes apart. When
                                // stride is a multiple of 3, as in DRRDisplayViewModel's buffers,
                                // the snap on the next line changes nothing; otherwise it moves to
                                // the nearest multiple of 3.
                                int byte_index = currentY * stride + j * 3;
                                if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                                // Only R, G and B are written, in Rgb24 order; alpha is dropped.
                                image_bytes[byte_index] = Color.FromArgb(tColor.A, tColor.R, tColor.G, tColor.B).R;
                                image_bytes[byte_index + 1] = Color.FromArgb(tColor.A, tColor.R, tColor.G, tColor.B).G;
                                image_bytes[byte_index + 2] = Color.FromArgb(tColor.A, tColor.R, tColor.G, tColor.B).B;
                            }
                        }
                        else
                        {
                            int slopeCounter = 0;
                            // True when x falls while y rises, e.g. from (20, 10) to (14, 12);
                            // columns are then reflected across [startx, endx].
                            bool mirrored = (currentX - previousX) * (currentY - previousY) < 0;
                            for (int j = startY; j <= endY; j++)
                            {
                                // Each row fills slope + 1 columns. From (10, 10) to (16, 12):
                                // slope is 3 and rows run 10 to 12. Rows 10 and 11 fill columns
                                // 10–13, because after the first row tmpStartX is reset to startx
                                // + 3 × 0. Row 12 fills 13–16.
                                for (int k = tmpStartX; k <= tmpStartX + slope; k++)
                                {
                                    int col = mirrored ? startx + endx - k : k;
                                    int byte_index = j * stride + col * 3;
                                    if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                                    image_bytes[byte_index] = Color.FromArgb(tColor.A, tColor.R, tColor.G, tColor.B).R;
                                    image_bytes[byte_index + 1] = Color.FromArgb(tColor.A, tColor.R, tColor.G, tColor.B).G;
                                    image_bytes[byte_index + 2] = Color.FromArgb(tColor.A, tColor.R, tColor.G, tColor.B).B;
                                }
                                // The starting column moves by slope per row from the leftmost x,
                                // and is mirrored across the segment's x range when x falls as y
                                // grows.
                                tmpStartX = Convert.ToInt32(Math.Round(startx + slope * slopeCounter));
                                slopeCounter++;
                            }
                        }
                    }
                    // Clamped into the image so the next segment starts at the nearest edge pixel,
                    // e.g. currentX −5 becomes 0 and 600 in a 512-wide image becomes 511.
                    previousX = (currentX >= 0) ? ((currentX < xSize) ? currentX : xSize - 1) : 0;
                    previousY = (currentY >= 0) ? ((currentY < ySize) ? currentY : ySize - 1) : 0;
                    i++;
                }
            }
        }

        /// <summary>
        /// Corners are rotated by the collimator angle in degrees using x' = x cos θ − y sin θ and
        /// y' = x sin θ + y cos θ, with jaw X as x and jaw Y as y; at 90° the corner (X1, Y2) maps
        /// to (−Y2, X1).
        /// </summary>
        public static void AddJawOnImage(VRect<double> jawPositions, double collAngle, int xSize, int ySize, double xRes, double yRes, int stride, ref byte[] image_bytes)
        {
            double trueX1 = jawPositions.X1 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y2 * Math.Sin(collAngle * Math.PI / 180);
            double trueX2 = jawPositions.X2 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y2 * Math.Sin(collAngle * Math.PI / 180);

            double trueY1 = jawPositions.X1 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y2 * Math.Cos(collAngle * Math.PI / 180);
            double trueY2 = jawPositions.X2 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y2 * Math.Cos(collAngle * Math.PI / 180);

            int X1 = ((xSize / 2) + Convert.ToInt32(Math.Round(trueX1 / xRes)));
            int X2 = ((xSize / 2) + Convert.ToInt32(Math.Round(trueX2 / xRes)));
            int Y1 = ((ySize / 2) - Convert.ToInt32(Math.Round(trueY1 / yRes)));
            int Y2 = ((ySize / 2) - Convert.ToInt32(Math.Round(trueY2 / yRes)));

            // First edge runs from (X1, Y2) to (X2, Y2). This loop includes i = 100 and so its end
            // corner; the other three stop at 99, and each one's end corner is where the next edge
            // starts.
            for (int i = 0; i <= 100; i++)
            {
                // Steps are one hundredth of the edge's pixel span; Convert.ToInt32 rounds halves
                // to even, e.g. 12.5 becomes 12.
                int pointX1 = Convert.ToInt32((X1) + (i * ((X2 - X1) / 100.0)));
                int pointY1 = Convert.ToInt32((Y1) + (i * ((Y2 - Y1) / 100.0)));

                int byte_index = pointY1 * stride + pointX1 * 3;
                if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                // Yellow: full red and green, no blue.
                image_bytes[byte_index] = Convert.ToByte(255);
                image_bytes[byte_index + 1] = Convert.ToByte(255);
                image_bytes[byte_index + 2] = Convert.ToByte(000);
            }

            // Second edge: (X2, Y2) to (X2, Y1).
            double X1_E = jawPositions.X2 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y2 * Math.Sin(collAngle * Math.PI / 180);
            double X2_E = jawPositions.X2 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y1 * Math.Sin(collAngle * Math.PI / 180);

            double Y1_E = jawPositions.X2 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y2 * Math.Cos(collAngle * Math.PI / 180);
            double Y2_E = jawPositions.X2 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y1 * Math.Cos(collAngle * Math.PI / 180);

            int X1_Val = ((xSize / 2) + Convert.ToInt32(Math.Round(X1_E / xRes)));
            int X2_Val = ((xSize / 2) + Convert.ToInt32(Math.Round(X2_E / xRes)));
            int Y1_Val = ((ySize / 2) - Convert.ToInt32(Math.Round(Y1_E / yRes)));
            int Y2_Val = ((ySize / 2) - Convert.ToInt32(Math.Round(Y2_E / yRes)));

            for (int i = 0; i < 100; i++)
            {
                int pointX2 = Convert.ToInt32((X1_Val) + (i * ((X2_Val - X1_Val) / 100.0)));
                int pointY2 = Convert.ToInt32((Y1_Val) + (i * ((Y2_Val - Y1_Val) / 100.0)));

                int byte_index = pointY2 * stride + pointX2 * 3;
                if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                image_bytes[byte_index] = Convert.ToByte(255);
                image_bytes[byte_index + 1] = Convert.ToByte(255);
                image_bytes[byte_index + 2] = Convert.ToByte(000);
            }

            // Third edge: (X2, Y1) to (X1, Y1).
            double X1_F = jawPositions.X2 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y1 * Math.Sin(collAngle * Math.PI / 180);
            double X2_F = jawPositions.X1 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y1 * Math.Sin(collAngle * Math.PI / 180);

            double Y1_F = jawPositions.X2 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y1 * Math.Cos(collAngle * Math.PI / 180);
            double Y2_F = jawPositions.X1 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y1 * Math.Cos(collAngle * Math.PI / 180);

            int X1_Val1 = ((xSize / 2) + Convert.ToInt32(Math.Round(X1_F / xRes)));
            int X2_Val1 = ((xSize / 2) + Convert.ToInt32(Math.Round(X2_F / xRes)));
            int Y1_Val1 = ((ySize / 2) - Convert.ToInt32(Math.Round(Y1_F / yRes)));
            int Y2_Val1 = ((ySize / 2) - Convert.ToInt32(Math.Round(Y2_F / yRes)));

            for (int i = 0; i < 100; i++)
            {
                int pointX3 = Convert.ToInt32((X1_Val1) + (i * ((X2_Val1 - X1_Val1) / 100.0)));
                int pointY3 = Convert.ToInt32((Y1_Val1) + (i * ((Y2_Val1 - Y1_Val1) / 100.0)));

                int byte_index = pointY3 * stride + pointX3 * 3;
                if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                image_bytes[byte_index] = Convert.ToByte(255);
                image_bytes[byte_index + 1] = Convert.ToByte(255);
                image_bytes[byte_index + 2] = Convert.ToByte(000);
            }

            // Fourth edge closes the rectangle from (X1, Y1) to (X1, Y2).
            double X1_G = jawPositions.X1 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y1 * Math.Sin(collAngle * Math.PI / 180);
            double X2_G = jawPositions.X1 * Math.Cos(collAngle * Math.PI / 180) - jawPositions.Y2 * Math.Sin(collAngle * Math.PI / 180);

            double Y1_G = jawPositions.X1 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y1 * Math.Cos(collAngle * Math.PI / 180);
            double Y2_G = jawPositions.X1 * Math.Sin(collAngle * Math.PI / 180) + jawPositions.Y2 * Math.Cos(collAngle * Math.PI / 180);

            int X1_VV = ((xSize / 2) + Convert.ToInt32(Math.Round(X1_G / xRes)));
            int X2_VV = ((xSize / 2) + Convert.ToInt32(Math.Round(X2_G / xRes)));
            int Y1_VV = ((ySize / 2) - Convert.ToInt32(Math.Round(Y1_G / yRes)));
            int Y2_VV = ((ySize / 2) - Convert.ToInt32(Math.Round(Y2_G / yRes)));

            for (int i = 0; i < 100; i++)
            {
                int pointX4 = Convert.ToInt32((X1_VV) + (i * ((X2_VV - X1_VV) / 100.0)));
                int pointY4 = Convert.ToInt32((Y1_VV) + (i * ((Y2_VV - Y1_VV) / 100.0)));

                int byte_index = pointY4 * stride + pointX4 * 3;
                if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                image_bytes[byte_index] = Convert.ToByte(255);
                image_bytes[byte_index + 1] = Convert.ToByte(255);
                image_bytes[byte_index + 2] = Convert.ToByte(000);
            }

            // Red circle of 360 points one degree apart, with radius one unit around the image
            // centre, e.g. 2 pixels at resolution 0.5; adding the sine to the centre row mirrors
            // the circle, which leaves it unchanged.
            for (int i = 0; i < 360; i++)
            {
                int pointY5 = ((ySize / 2) + Convert.ToInt32(Math.Round(Math.Sin(i * Math.PI / 180) / yRes)));
                int pointX5 = ((xSize / 2) + Convert.ToInt32(Math.Round(Math.Cos(i * Math.PI / 180) / xRes)));

                int byte_index = pointY5 * stride + pointX5 * 3;
                if (byte_index % 3 == 1) { byte_index--; } else if (byte_index % 3 == 2) { byte_index++; }

                image_bytes[byte_index] = Convert.ToByte(255);
                image_bytes[byte_index + 1] = Convert.ToByte(000);
                image_bytes[byte_index + 2] = Convert.ToByte(000);
            }
        }
    }
}
