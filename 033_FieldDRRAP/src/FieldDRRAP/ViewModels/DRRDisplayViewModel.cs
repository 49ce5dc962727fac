/*
 * Turns up to four beams into grey reference-image bitmaps with structure outlines, each paired
 * with the beam's Id as a title, for DRRDisplayView to bind to. The constructor fills the numbered
 * slots in beam order and calls GetDRR for each. GetDRR reads the beam's reference image, scales
 * its values to 0–255 grey, and draws the body outline and optionally the plan's target outline
 * through ImageService. Slots past the number of beams stay null.
 */
using CYNOTEC.TPS.Common.Model.API;
using System.Windows.Media.Imaging;
using System.Windows.Media;
using System;
using CYNOTEC.TPS.Common.Model.Types;
using ImageTesting.Services;
using System.Linq;
using System.Collections.Generic;
using System.Windows;

namespace FieldDRRAP.ViewModels
{
    public class DRRDisplayViewModel
    {
        private PlanSetup _plan;
        private DRRDesignViewModel.DRRDesignData _drrDesignData;

        /// <summary>
        /// Four fixed slots match the pack element's groups of four; a fifth or later beam passed
        /// in is ignored.
        /// </summary>
        public string DRRTitle1 { get; set; }
        public string DRRTitle2 { get; set; }
        public string DRRTitle3 { get; set; }
        public string DRRTitle4 { get; set; }
        public BitmapSource DRR1 { get; set; }
        public BitmapSource DRR2 { get; set; }
        public BitmapSource DRR3 { get; set; }
        public BitmapSource DRR4 { get; set; }

        public DRRDisplayViewModel(PlanSetup plan, IEnumerable<Beam> beams, DRRDesignViewModel.DRRDesignData drrDesignData, bool bSetupField)
        {
            _plan = plan;
            _drrDesignData = drrDesignData;

            if (beams.Any())
            {
                DRRTitle1 = GetTitle(beams.ElementAt(0));
                DRR1 = GetDRR(beams.ElementAt(0), bSetupField);
                if (beams.Count() > 1)
                {
                    DRRTitle2 = GetTitle(beams.ElementAt(1));
                    DRR2 = GetDRR(beams.ElementAt(1), bSetupField);
                }
                if (beams.Count() > 2)
                {
                    DRRTitle3 = GetTitle(beams.ElementAt(2));
                    DRR3 = GetDRR(beams.ElementAt(2), bSetupField);
                }
                if (beams.Count() > 3)
                {
                    DRRTitle4 = GetTitle(beams.ElementAt(3));
                    DRR4 = GetDRR(beams.ElementAt(3), bSetupField);
                }
            }
        }

        private BitmapSource GetDRR(Beam beam, bool bSetupField)
        {

            // Starting buffer is a 512 by 512 black Rgb24 image with stride (512 × 24 + 7) / 8 =
            // 1536 bytes; it survives only when the beam has no reference image.
            var pixelFormat = PixelFormats.Rgb24;
            int rawStride = (512 * pixelFormat.BitsPerPixel + 7) / 8;
            byte[] image_bytes = new byte[rawStride * 512];

            var beamImage = beam.ReferenceImage;
            var xSize = 512;
            var ySize = 512;
            var xRes = 1.0;
            var yRes = 1.0;

            if (beamImage != null)
            {
                xSize = beamImage.XSize;
                ySize = beamImage.YSize;
                xRes = beamImage.XRes;
                yRes = beamImage.YRes;
                // GetVoxels fills plane 0 into a [row, column] array, so the first index is y.
                int[,] tmpImageVoxelData = new int[ySize, xSize];
                beamImage.GetVoxels(0, tmpImageVoxelData);


                int[] values = new int[xSize * ySize];
                for (int y = 0; y < ySize; y++)
                {
                    for (int x = 0; x < xSize; x++)
                    {
                        // Stored row by row, so the index walks along x within each y.
                        values[x + xSize * y] = tmpImageVoxelData[y, x]; //hounsfield unit cast to rgb value
                    }
                }


                //Color details for rendering
                var max = values.Max();
                var min = values.Min();

                // With 24 bits per pixel the stride is exactly xSize × 3, e.g. 300 columns give
                // 900 bytes, so pixel i starts at byte i × 3 with no row padding.
                rawStride = (xSize * pixelFormat.BitsPerPixel + 7) / 8;
                image_bytes = new byte[rawStride * ySize];

                for (int i = 0; i < values.Length; i++)
                {
                    var value = (double)values[i];
                    // Values are stretched linearly between the image minimum and maximum: min
                    // maps to 0, max to 255, and a value halfway between gives 127.5, which
                    // Convert.ToByte rounds to 128.
                    byte intensity = Convert.ToByte(byte.MaxValue * ((value - min) / (max - min)));
                    image_bytes[i * 3] = intensity;
                    image_bytes[i * 3 + 1] = intensity;
                    image_bytes[i * 3 + 2] = intensity;
                }
            }

            // Only the first structure typed EXTERNAL is used; without one no body outline is
            // drawn.
            var structure = _plan.StructureSet.Structures.FirstOrDefault(st => st.DicomType == "EXTERNAL");
            // Outlines are skipped for setup fields and for beams whose energy mode name contains
            // a capital E.
            if (structure != null&&!bSetupField && !beam.EnergyModeDisplayName.Contains("E"))
            {
                Point[][] contourPoints = beam.GetStructureOutlines(structure, true);

                //Add contour to image
                ImageService.AddContourToImage(contourPoints, xSize, ySize, xRes, yRes, rawStride, structure.Color, ref image_bytes);
            }
            // Drawn after the body outline, so its colour wins where they overlap; it needs
            // bTarget and the same field conditions as above.
            if (_drrDesignData.bTarget && !bSetupField && !beam.EnergyModeDisplayName.Contains("E"))
            {
                if (_plan.StructureSet.Structures.Any(st => st.Id.Equals(_plan.TargetVolumeID)))
                {
                    var tmpTargetStructure = _plan.StructureSet.Structures.First(st => st.Id.Equals(_plan.TargetVolumeID));
                    if (tmpTargetStructure != null)
                    {
                        Point[][] contourPoints = beam.GetStructureOutlines(tmpTargetStructure, true);

                        //Add contour to image
                        ImageService.AddContourToImage(contourPoints, xSize, ySize, xRes, yRes, rawStride, tmpTargetStructure.Color, ref image_bytes);
                    }
                }
            }

            // Dots per inch are 25.4 divided by the pixel resolution, e.g. xRes 0.5 gives 50.8;
            // with no reference image the default of 1 gives 25.4.
            var bitmap = BitmapSource.Create(
                                    xSize, ySize, 25.4 / xRes, 25.4 / yRes,
                                    pixelFormat, null, image_bytes, rawStride);
            return bitmap;

        }

        private string GetTitle(Beam beam)
        {
            return beam.Id;
        }
    }
}
