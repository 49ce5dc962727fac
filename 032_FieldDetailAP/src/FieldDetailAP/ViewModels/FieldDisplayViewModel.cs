/*
 * Builds the display model for one beam of a plan, with formatted field properties, jaw geometry,
 * and optional DRR and fluence images. All the work runs in the constructor: it stores its
 * arguments in fields, copies beam data into FieldDetails, and then renders images as the design
 * flags ask. The private builders read the shared _plan, _beam, _bSetupBeam and _fieldDesign
 * fields, which nothing reassigns after construction. Images are 24-bit RGB byte buffers filled by
 * hand, overlaid with contours through ImageService, and wrapped with BitmapSource.Create.
 */
using System;
using System.Linq;
using System.Windows.Media.Imaging;
using FieldDetailAP.Models;
using static FieldDetailAP.ViewModels.FieldDetailDesignViewModel;
using ImageTesting.Services;
using CYNOTEC.TPS.Common.Model.API;
using System.Windows.Media;
using System.Windows;
using CYNOTEC.TPS.Common.Model.Types;

namespace FieldDetailAP.ViewModels
{
    public class FieldDisplayViewModel
    {
        /// <summary>
        /// The arguments are stored in fields first because BuildDRR, called further down, reads
        /// those fields rather than parameters.
        /// </summary>
        public FieldDisplayViewModel(FieldDetailDesign fieldDesign, PlanSetup plan, Beam beam, bool bSetupBeam )
        {
            _plan = plan;
            _beam = beam;
            _bSetupBeam = bSetupBeam;
            _fieldDesign = fieldDesign;

            FieldDetails = new FieldDetailModel();
            // The two section flags come straight from the design, so the view can hide the
            // property block or the geometry block independently of the values filled below.
            FieldDetails.bFieldDetails = fieldDesign.bFieldProperties;
            FieldDetails.bFieldGeometry = fieldDesign.bFieldGeometries;

            FieldDetails.FieldId = _beam.Id;
            FieldDetails.FieldName = _beam.Name;
            FieldDetails.Energy = _beam.EnergyModeDisplayName;
            FieldDetails.Technique = _beam.Technique.Id;
            FieldDetails.Machine = _beam.TreatmentUnit.Id;
            FieldDetails.DoseRate = _beam.DoseRate;
            // A plan type of NotDefined is shown as a dash instead of its enum name.
            FieldDetails.MLCPlanType = _beam.MLCPlanType == MLCPlanType.NotDefined ? "-" : _beam.MLCPlanType.ToString();
            FieldDetails.ToleranceTable = _beam.ToleranceTableLabel;
            FieldDetails.FieldAttachments = GetFieldAttachments(_beam);

            FieldDetails.Gantry = GetGantry(_beam);
            // Collimator and couch come from the first control point only and are converted to the
            // user's angle scale; First throws if the beam has no control points.
            FieldDetails.Collimator = _beam.CollimatorAngleToUser(_beam.ControlPoints.First().CollimatorAngle);
            FieldDetails.CouchAngle = _beam.PatientSupportAngleToUser(_beam.ControlPoints.First().PatientSupportAngle);
            // SSD is divided by 10 and printed with one decimal in the current culture, so 1000
            // becomes "100.0".
            FieldDetails.SSD = $"{_beam.SSD / 10:F1}";
            FieldDetails.Isocenter = GetIsocenter(_beam.IsocenterPosition);
            // Field size is the union of the jaw openings over all control points: the largest X2
            // minus the smallest X1, so X1 -50 and X2 70 give "12.0".
            FieldDetails.FieldX = $"{(_beam.ControlPoints.Max(cp => cp.JawPositions.X2) - _beam.ControlPoints.Min(cp => cp.JawPositions.X1)) / 10:F1}";
            FieldDetails.FieldY = $"{(_beam.ControlPoints.Max(cp => cp.JawPositions.Y2) - _beam.ControlPoints.Min(cp => cp.JawPositions.Y1)) / 10:F1}";
            // X1 and Y1 keep their sign only when the machine scale is named IEC61217; on any
            // other scale the smallest jaw value is negated, so -50 shows as "5.0".
            FieldDetails.X1 = $"{(_beam.TreatmentUnit.MachineScaleDisplayName.Equals("IEC61217") ? (_beam.ControlPoints.Min(cp => cp.JawPositions.X1) / 10) : (-1 * _beam.ControlPoints.Min(cp => cp.JawPositions.X1) / 10)):F1}";
            FieldDetails.X2 = $"{_beam.ControlPoints.Max(cp => cp.JawPositions.X2) / 10 :F1}";
            FieldDetails.Y1 = $"{(_beam.TreatmentUnit.MachineScaleDisplayName.Equals("IEC61217") ? (_beam.ControlPoints.Min(cp => cp.JawPositions.Y1) / 10) : (-1 * _beam.ControlPoints.Min(cp => cp.JawPositions.Y1) / 10)):F1}";
            FieldDetails.Y2 = $"{_beam.ControlPoints.Max(cp => cp.JawPositions.Y2) / 10:F1}";
            // A meterset of NaN is shown as a dash.
            FieldDetails.MU = $"{(!double.IsNaN(_beam.Meterset.Value) ? _beam.Meterset.Value.ToString("F1") : "-")}";

            // DRR
            if (fieldDesign.bDRR)
            {
                // Without the setup-only option every beam gets a DRR, and BuildDRR then falls
                // back to a black 512 by 512 image with contours when there is no reference image.
                if (!fieldDesign.bSetupOnlyDRR)
                {
                    FieldDetails.ShowDRR = true;
                    FieldDetails.DRR = BuildDRR();
                }
                else
                {
                    // In setup-only mode non-setup fields leave ShowDRR false; setup fields show
                    // either the DRR or a message naming the beam.
                    if (_beam.IsSetupField)
                    {
                        FieldDetails.ShowDRR = true;
                        if (_beam.ReferenceImage != null)
                            FieldDetails.DRR = BuildDRR();
                        else
                            FieldDetails.DRRMessage = $"No Reference image for {_beam.Id}";
                    }
                }
            }

            // Fluence
            if (fieldDesign.bFluence)
            {
                // When no optimal fluence exists, ShowFluence stays false and Fluence stays null.
                Fluence fluence = _beam.GetOptimalFluence();
                if (fluence != null)
                {
                    FieldDetails.ShowFluence = true;
                    FieldDetails.Fluence = BuildFluence(fluence);
                }
            }
        }

        #region Private members

        private PlanSetup _plan;
        private Beam _beam;
        /// <summary>
        /// This is the caller's setup flag, separate from Beam.IsSetupField; when it is true,
        /// BuildDRR draws no contours.
        /// </summary>
        private bool _bSetupBeam;
        private FieldDetailDesign _fieldDesign;
        public FieldDetailModel FieldDetails { get; set; }
        #endregion Private members

        #region Private methods               

        /// <summary>
        /// Renders the fluence as a blue-green-red ramp: the smallest value is pure blue, the
        /// midpoint pure green and the largest pure red, with linear blends in between.
        /// </summary>
        private BitmapSource BuildFluence(Fluence fluence)
        {
            // The loops below read this array as [row, column], with height rows and width
            // columns.
            float[,] pixels = fluence.GetPixels();

            int width = fluence.XSizePixel;
            int height = fluence.YSizePixel;

            var rgb24 = PixelFormats.Rgb24;
            // Rgb24 is 3 bytes per pixel, so the stride is exactly width * 3 with no padding,
            // which lets the colour loop index the buffer as i * 3 without row offsets.
            int rawStride = (width * rgb24.BitsPerPixel + 7) / 8;
            float min = 1000;
            float max = -1;
            for (int i = 0; i < height; i++)
                for (int j = 0; j < width; j++)
                {
                    if (pixels[i, j] < min) min = pixels[i, j];
                    if (pixels[i, j] > max) max = pixels[i, j];
                }

            // The array is flattened row by row, so index j + width * i matches the buffer's
            // row-major layout.
            float[] pixelArray = new float[width * height];
            for (int i = 0; i < height; i++)
                for (int j = 0; j < width; j++)
                    pixelArray[j + (width * i)] = pixels[i, j];


            double middle = (max + min) / 2;

            byte[] pixelsLUT = new byte[rawStride * height];

            for (int i = 0; i < pixelArray.Length; ++i)
            {
                float pixel = pixelArray[i];
                Color color = new Color();

                if (pixel < min)
                {
                    color.B = Convert.ToByte(0);
                    color.R = Convert.ToByte(0);
                    color.G = Convert.ToByte(0);
                }
                else if (pixel < middle)
                {
                    color.R = Convert.ToByte(0);
                    // In the lower half blue fades and green rises: with min 0 and max 2 (middle
                    // 1), a value of 0.5 gives B and G of 127.5, which Convert.ToByte rounds to
                    // 128.
                    color.B = Convert.ToByte(255 - 255 * ((pixel - min) / (middle - min)));
                    color.G = Convert.ToByte(255 - 255 * ((middle - pixel) / (middle - min)));
                }
                else if (pixel <= max)
                {
                    color.B = Convert.ToByte(0);
                    // The upper half starts at the midpoint inclusive, where green fades and red
                    // rises, so a value equal to the middle is pure green and the maximum is pure
                    // red.
                    color.R = Convert.ToByte(255 - 255 * ((max - pixel) / (max - middle)));
                    color.G = Convert.ToByte(255 - 255 * ((pixel - middle) / (max - middle)));
                }
                else if (pixel > max)
                {
                    color.R = Convert.ToByte(0);
                    color.B = Convert.ToByte(0);
                    color.G = Convert.ToByte(0);
                }

                pixelsLUT[i * 3] = color.R;
                pixelsLUT[i * 3 + 1] = color.G;
                pixelsLUT[i * 3 + 2] = color.B;

            }

            // DPI is 25.4 divided by XSizeMM per pixel, so the bitmap's device-independent size
            // follows the fluence's physical extent; for example, 200 over 400 pixels gives 50.8
            // dpi.
            return BitmapSource.Create(
                width,
                height,
                (25.4 / (fluence.XSizeMM / fluence.XSizePixel)),
                (25.4 / (fluence.YSizeMM / fluence.YSizePixel)),
                rgb24,
                null,
                pixelsLUT,
                rawStride);
        }

        private BitmapSource BuildBEV()
        {
            int width = 512;
            int height = 512;            

            var rgb24 = PixelFormats.Rgb24;
            int rawStride = (width * rgb24.BitsPerPixel + 7) / 8;
            byte[] pixelsLUT = new byte[rawStride * height];

            // Build contour if any external contour exists
            if (_plan.StructureSet.Structures.Any(st => st.DicomType == "EXTERNAL"))
            {
                var s = _plan.StructureSet.Structures.First(st => st.DicomType == "EXTERNAL");
                Point[][] outline1 = _beam.GetStructureOutlines(s, true);
                ImageService.AddContourToImage(outline1, width, height, 1, 1, rawStride, s.Color, ref pixelsLUT);
            }

            // Build contour if the target structure exists
            if (_plan.StructureSet.Structures.Any(st => st.Id == _plan.TargetVolumeID))
            {
                var s = _plan.StructureSet.Structures.First(st => st.Id == _plan.TargetVolumeID);
                Point[][] outline1 = _beam.GetStructureOutlines(s, true);
                ImageService.AddContourToImage(outline1, width, height, 1, 1, rawStride, s.Color, ref pixelsLUT);
            }

            // Build jaws
            if (_beam.ControlPoints.Any(cp => cp.JawPositions != null))
            {
                double x1 = _beam.ControlPoints.Min(cp => cp.JawPositions.X1);
                double x2 = _beam.ControlPoints.Max(cp => cp.JawPositions.X2);
                double y1 = _beam.ControlPoints.Min(cp => cp.JawPositions.Y1);
                double y2 = _beam.ControlPoints.Max(cp => cp.JawPositions.Y2);
                VRect<double> rJaws = new VRect<double>(x1, y1, x2, y2);

                ImageService.AddJawOnImage(rJaws, _beam.ControlPoints.First().CollimatorAngle, width, height, 1, 1, rawStride, ref pixelsLUT);
            }
            
            // Build BEV
            return BitmapSource.Create(
                width,
                height,
                25.4,
                25.4,
                rgb24,
                null,
                pixelsLUT,
                rawStride);
        }

        /// <summary>
        /// Builds a grayscale DRR from the beam's reference image and overlays the external and
        /// target contours; without a reference image it keeps a black 512 by 512 buffer at
        /// resolution 1 and still draws the contours onto it.
        /// </summary>
        private BitmapSource BuildDRR()
        {
            var rgb24 = PixelFormats.Rgb24;
            int rawStride = (512 * rgb24.BitsPerPixel + 7) / 8;
            byte[] pixelsLUT = new byte[rawStride * 512];

            // Get reference image
            Image reference_image = _beam.ReferenceImage;
            int width = 512;
            int height = 512;
            double dpi_w = 1;
            double dpi_h = 1;

            if (reference_image != null)
            {
                // Size and resolution from the reference image replace the defaults, and the
                // contour calls and BitmapSource.Create below use them.
                width = reference_image.XSize;
                height = reference_image.YSize;
                dpi_w = reference_image.XRes;
                dpi_h = reference_image.YRes;

                // Build DRR
                int[,] pixels2D = new int[height, width];
                // Reads plane 0 into a [height, width] array.
                reference_image.GetVoxels(0, pixels2D);

                int[] pixelArray = new int[width * height];

                for (int i = 0; i < height; i++)
                    for (int j = 0; j < width; j++)
                        pixelArray[j + (width * i)] = pixels2D[i, j];

                // Applies a linear grayscale stretch: min maps to 0 and max to 255, so with min
                // 100 and max 300 a voxel of 200 gives 127.5, which rounds to 128, in all three
                // channels.
                int max = pixelArray.Max();
                int min = pixelArray.Min();

                // The stride and the buffer are rebuilt for the image's real width and height,
                // discarding the 512 by 512 default.
                rawStride = (width * rgb24.BitsPerPixel + 7) / 8;
                pixelsLUT = new byte[rawStride * height];

                for (int i = 0; i < pixelArray.Length; i++)
                {
                    double pixel = pixelArray[i];
                    byte value = Convert.ToByte((255 * ((pixel - min) / (max - min))));

                    pixelsLUT[i * 3] = value;
                    pixelsLUT[i * 3 + 1] = value;
                    pixelsLUT[i * 3 + 2] = value;
                }
            }

            // Build contour if any external contour exists
            if (_plan.StructureSet.Structures.Any(st => st.DicomType == "EXTERNAL"))
            {
                var s = _plan.StructureSet.Structures.FirstOrDefault(st => st.DicomType == "EXTERNAL");

                // The external contour is drawn only when the caller's setup flag is false and the
                // energy display name contains no capital E.
                if (!_bSetupBeam && !_beam.EnergyModeDisplayName.Contains("E"))
                {
                    Point[][] outline = _beam.GetStructureOutlines(s, true);
                    ImageService.AddContourToImage(outline, width, height, dpi_w, dpi_h, rawStride, s.Color, ref pixelsLUT);
                }
            }

            // Build contour for PTV
            if (_fieldDesign.bPlanTargetDRR && !_bSetupBeam && !_beam.EnergyModeDisplayName.Contains("E"))
            {
                if (_plan.StructureSet.Structures.Any(st => st.Id.Equals(_plan.TargetVolumeID)))
                {
                    var s = _plan.StructureSet.Structures.First(st => st.Id.Equals(_plan.TargetVolumeID));
                    if (s != null)
                    {
                        Point[][] outline = _beam.GetStructureOutlines(s, true);
                        ImageService.AddContourToImage(outline, width, height, dpi_w, dpi_h, rawStride, s.Color, ref pixelsLUT);
                    }
                }
            }

            // DPI is 25.4 over the resolution: 25.4 dpi with the default resolution of 1, and 50.8
            // dpi for a resolution of 0.5.
            return BitmapSource.Create(
                width,
                height,
                (25.4 / dpi_w),
                (25.4 / dpi_h),
                rgb24,
                null,
                pixelsLUT,
                rawStride);
        }

        /// <summary>
        /// Converts the DICOM isocenter into user coordinates of the plan's structure set image,
        /// divides each axis by 10 and formats the result, so (15, -30, 120) becomes
        /// "(1.5,-3.0,12.0)".
        /// </summary>
        private string GetIsocenter(VVector isocenter)
        {
            var isocenterUser = _plan.StructureSet.Image.DicomToUser(isocenter, _plan);
            return String.Format("({0:F1},{1:F1},{2:F1})", isocenterUser.x / 10, isocenterUser.y / 10, isocenterUser.z / 10);
        }

        /// <summary>
        /// For techniques whose Id contains ARC, the text gives the start angle, the direction and
        /// the stop angle from the first and last control points, such as "181 CW 179"; any
        /// direction other than CounterClockwise prints CW. Other techniques show only the first
        /// angle.
        /// </summary>
        private string GetGantry(Beam beam)
        {
            if (beam.Technique.Id.Contains("ARC"))
            {
                return string.Format("{0} {1} {2}",
                                       beam.GantryAngleToUser(beam.ControlPoints.First().GantryAngle),
                                       beam.GantryDirection == GantryDirection.CounterClockwise ? "CCW" : "CW",
                                       beam.GantryAngleToUser(beam.ControlPoints.Last().GantryAngle));
            }
            else
                return beam.GantryAngleToUser(beam.ControlPoints.First().GantryAngle).ToString();
        }

        /// <summary>
        /// Lists the first bolus, wedge and block by Id, in that order, each with a label on its
        /// own line. Further items of the same kind are left out, and a beam with none returns an
        /// empty string.
        /// </summary>
        private string GetFieldAttachments(Beam beam)
        {
            string noProperties = string.Empty;
            if (beam.Boluses.Any())
            {
                noProperties = "Bolus: " + beam.Boluses.First().Id;
            }
            if (beam.Wedges.Any())
            {
                if (string.IsNullOrEmpty(noProperties))
                {
                    noProperties = "Wedge: " + beam.Wedges.First().Id;
                }
                else
                {
                    noProperties += "\nWedge: " + beam.Wedges.First().Id;
                }
            }
            if (beam.Blocks.Any())
            {
                if (string.IsNullOrEmpty(noProperties))
                {
                    noProperties = "Block: " + beam.Blocks.First().Id;
                }
                else
                {
                    noProperties += "\nBlock: " + beam.Blocks.First().Id;
                }
            }
            return noProperties;
        }

        #endregion Private methods

    }
}
