using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using CYNOTEC.TPS.Common.Model.API;
using ScottPlot;
using ScottPlot.Drawing;
using System.IO;
using CYNOTEC.TPS.Common.Model.Types;
using System.Windows.Media.Imaging;
using System.Reflection;

namespace GS_DVHAP_Ext
{
    /// <summary>
    /// Builds the DVH bitmap once at construction; later changes to Plan or Structures do not
    /// redraw it unless GenerateImage is called again.
    /// </summary>
    public class GS_DVHViewModel_Ext
    {
        private PlanningItem _plan;
        private List<Structure> _structures;
        private BitmapImage _dvhImage;
        public string docDetailsPath { get => Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), @"Resources\Temp\DocumentDetails.txt"); }
        private string fontName { get; set; }

        #region Properties
        public PlanningItem Plan
        {
            get
            {
                return _plan;
            }
            set
            {
                _plan = value;
            }
        }
        public List<Structure> Structures
        {
            get
            {
                return _structures;
            }
            set
            {
                _structures = value;
            }
        }
        public BitmapImage DvhImage
        {
            get
            {
                return _dvhImage;
            }
            set
            {
                _dvhImage = value;
            }
        }
        #endregion

        public GS_DVHViewModel_Ext(PlanningItem plan, IEnumerable<Structure> structures)
        {
            _structures = new List<Structure>();
            _plan = null;

            // Defaults must be set first because GenerateImage reads the plan, structures and font
            // name.
            SetDefaults(plan, structures);

            GenerateImage();
        }

        /// <summary>
        /// A null or empty structure list falls back to the plan's DVH selection or a type-based
        /// filter.
        /// </summary>
        public void SetDefaults(PlanningItem plan, IEnumerable<Structure> structures)
        {

            _plan = plan;

            // clear the lists if they already contain data
            _structures.Clear();

            // if the collection is not null and has structures, they are then assigned 
            if (structures != null && structures.Count() > 0)
            {
                // The list is replaced, not filled, so the Clear above has no effect on a
                // non-empty input.
                _structures = structures.ToList();
            }
            // otherwise, they are assigned default structures
            else
            {
                _structures = setDefaultStructures();
            }

            // set defaults for other parameters
            _dvhImage = new BitmapImage();

            fontName = "calibri";
        }

        /// <summary>
        /// Needs _plan set; the fallback filter also needs a structure set on the plan.
        /// </summary>
        private List<Structure> setDefaultStructures()
        {
            List<Structure> defaultStructures = new List<Structure>();

            // get registered dvh structures
            defaultStructures = _plan.StructuresSelectedForDvh.ToList();

            // if empty, set to all target volumes, organs, the body and a non-empty external
            if (!defaultStructures.Any()) 
            {
                // Matches any DICOM type containing "TV" (for example PTV, CTV, GTV), "ORGAN" with
                // exact case, BODY, and EXTERNAL only when it has contours.
                defaultStructures = _plan.StructureSet.Structures
                                         .Where(st =>    st.DicomType.ToUpper().Contains("TV") 
                                                      || st.DicomType.Equals("ORGAN") 
                                                      || st.DicomType.ToUpper().Equals("BODY")
                                                      || (st.DicomType.ToUpper().Equals("EXTERNAL") && !st.IsEmpty))
                                         .ToList(); 
            }

            return defaultStructures;
        }

        /// <summary>
        /// Generates a bitmap plot containing DVH data over assigned structures
        /// </summary>
        public void GenerateImage()
        {
            // Make dummy plot and retrieve dose for further data processing
            int scaling = 64;
            // Integer divisions below truncate: 10 / 2 gives axis lines of 5 and 10 / 3 gives grid
            // lines of 3.
            int lineThickness = 10;
            // The plot is drawn large, 2400 by 1800 pixels, and the view scales it down uniformly,
            // so font sizes are scaled by 64.
            Plot plot = new Plot(width: 2400, height: 1800);

            // get dose
            CYNOTEC.TPS.Common.Model.API.Dose dose = _plan.Dose;

            // get document details
            getDocumentDetails();

            // font settings
            Font docFont = new Font()
            {
                Name = fontName,
                Bold = true,
            };

            // Font sizes derive from scaling: title 76.8, axis labels 64, tick labels 48, legend
            // 38.4.
            plot.Title("DVH for " + _plan.Id, fontSize: scaling * 1.2f, bold: true, fontName: docFont.Name);

            // define axes
            var xaxis = plot.XAxis;

            var doseUnit = getDoseUnit(_plan);

            xaxis.Label(label: $"Dose ({doseUnit})",
                        fontSize: scaling,
                        bold: true,
                        fontName: docFont.Name);
            xaxis.Line(width: (float)(lineThickness / 2));

            var yaxis = plot.YAxis;
            yaxis.Label(label: $"Volume (%)",
                        fontSize: scaling,
                        bold: true,
                        fontName: docFont.Name);
            yaxis.Line(width: (float)(lineThickness / 2));

            // store doses, volumes & colours for drawing, and add to plot as scattergraph
            foreach (var structure in _structures)
            {
                // Dose is absolute and volume relative in percent, sampled at a bin width of 1, so
                // volume fits the fixed 0 to 100 y range.
                var dvh = _plan.GetDVHCumulativeData(structure, DoseValuePresentation.Absolute, VolumePresentation.Relative, 1);

                if (dvh == null)
                {
                    // A zero-size red point at 0 Gy, 100% adds a legend entry marking the
                    // structure with no DVH, without drawing a curve.
                    plot.AddPoint(x: 0, y: 100, label: $"{structure.Id.ToUpper().Trim()}-(null DVH)", color: System.Drawing.Color.Red, size: 0, shape: MarkerShape.filledCircle);
                }
                else
                {
                    // init size
                    int size = dvh.CurveData.Length;

                    // init arrays of volumes and doses
                    double[] x = new double[size];
                    double[] y = new double[size];

                    for (int i = 0; i < size; i++)
                    {
                        x[i] = dvh.CurveData[i].DoseValue.Dose;
                        y[i] = dvh.CurveData[i].Volume;
                    }

                    // get colour
                    var colourByte = structure.Color;
                    // The structure's own colour and alpha are copied so curves match the planning
                    // system's display.
                    System.Drawing.Color colour = System.Drawing.Color.FromArgb(colourByte.A, colourByte.R, colourByte.G, colourByte.B);

                    // add scatter plot
                    plot.AddScatterLines(x, y, colour, lineWidth: lineThickness, label: structure.Id.ToUpper().Trim(), lineStyle: LineStyle.Solid);
                }
            }

            // format y-axis
            plot.SetAxisLimitsY(yMin: 0, yMax: 100); // 0-100 max
            // With zero margins the axes end exactly at the data and y limits, so 100% sits on the
            // top edge and dose starts at the left edge.
            plot.Margins(x: 0, y: 0); // remove align; align 100% to 0

            // add grid lines
            plot.Grid(color: System.Drawing.Color.Gray);

            xaxis.MajorGrid(lineWidth: (float)(lineThickness / 3), lineStyle: LineStyle.Dot);
            yaxis.MajorGrid(lineWidth: (float)(lineThickness / 3), lineStyle: LineStyle.Dot);

            // label axes
            xaxis.TickLabelStyle(bold: true, fontName: docFont.Name, fontSize: scaling * 0.75f);
            yaxis.TickLabelStyle(bold: true, fontName: docFont.Name, fontSize: scaling * 0.75f);

            // The top and right axes get the same line width so the plot has a closed frame.
            var yaxis2 = plot.YAxis2;
            var xaxis2 = plot.XAxis2;
            yaxis2.Line(width: (float)(lineThickness / 2));
            xaxis2.Line(width: (float)(lineThickness / 2));

            // Get bmp bitmap of plot without legend as reference size
            System.Drawing.Bitmap bmp = plot.GetBitmap(false);

            // create legend and assign values
            var plotLegend = plot.Legend(location: ScottPlot.Alignment.LowerCenter);
            plotLegend.FontBold = true;
            plotLegend.FontName = docFont.Name;
            plotLegend.FontSize = scaling * 0.6f;
            plotLegend.Location = Alignment.LowerLeft;
            plotLegend.Orientation = Orientation.Horizontal;

            // capture legend from plot (with legend entries)
            System.Drawing.Bitmap legend = plot.RenderLegend(false);

            // the legend is placed beside the plot
            bool isVertical = true;

            // The legend is always placed beside the plot; the horizontal render above is replaced
            // here.
            if (isVertical)
            {
                // get bitmap of legend in vertical orientation
                plotLegend.Orientation = Orientation.Vertical;
                legend = plot.RenderLegend(false);
                isVertical = true;
            }

            // combine bitmap with legend bitmap
            // cases out whether the legend is vertical or horizontal
            int combinedWidth;
            int combinedHeight;
            if (isVertical)
            {
                combinedWidth = bmp.Width + legend.Width;
                // Example: a 2400×1800 plot with a 500×900 legend gives a 2900×1800 image, with
                // the legend drawn at y = 450 to center it vertically.
                combinedHeight = Math.Max(bmp.Height, legend.Height);
            }
            else
            {
                combinedWidth = bmp.Width;
                combinedHeight = bmp.Height + legend.Height;
            }

            System.Drawing.Bitmap combined = new System.Drawing.Bitmap(combinedWidth, combinedHeight);
            using (System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(combined))
            {
                g.Clear(System.Drawing.Color.White);
                g.DrawImage(bmp, 0, 0);
                if (isVertical)
                {
                    // A legend taller than the plot is drawn from the top, so none of it is
                    // clipped.
                    g.DrawImage(legend, bmp.Width, Math.Max(0, bmp.Height - legend.Height) / 2);
                }
                else
                {
                    g.DrawImage(legend, Math.Abs(bmp.Width - legend.Width) / 2, bmp.Height);
                }
            }

            // The stream is left open because BitmapImage with the default cache option may read
            // from it after EndInit.
            MemoryStream ms = new MemoryStream();

            // Saved as BMP, so the image is stored without compression and no quality is lost.
            combined.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp);
            BitmapImage memoryBitmap = new BitmapImage();
            memoryBitmap.BeginInit();
            // The stream must be rewound after Save, otherwise BitmapImage reads from its end and
            // gets no data.
            ms.Seek(0, SeekOrigin.Begin);
            memoryBitmap.StreamSource = ms;
            memoryBitmap.EndInit();
            _dvhImage = memoryBitmap;
        }

        /// <summary>
        /// Gets the dose unit of the assigned plan
        /// </summary>
        /// <param name="planningItem"> assigned plan; can be PlanSetup or PlanSum </param>
        /// <returns> string designating dose unit, ex: "cGy", "Gy" </returns>
        private string getDoseUnit(PlanningItem planningItem)
        {
            // init local variables
            string doseUnit = string.Empty;
            PlanSetup plan = null;
            PlanSum planSum = null;

            // get plan dose unit; for common.model
            if (planningItem as PlanSetup != null)
            {
                // initialize values for if planningItem is a PlanSetup
                plan = planningItem as PlanSetup;
                // The unit comes from the plan's prescribed total dose, for example "Gy" or "cGy".
                doseUnit = plan.TotalDose.UnitAsString;
            }
            else
            {
                // initialize values for if planningItem is a PlanSum
                planSum = planningItem as PlanSum;
                // For a plan sum the unit of its first plan is used; an empty sum makes plan null
                // here.
                plan = planSum.PlanSetups.FirstOrDefault();
                doseUnit = plan.TotalDose.UnitAsString;
            }

            // output dose unit
            return doseUnit;
        }

        /// <summary>
        /// Reads document details from the txt file at docDetailsPath.
        /// Used to determine font for plot rendering.
        /// </summary>
        private void getDocumentDetails()
        {
            // reads from stored txt file, runs if file exists
            if (File.Exists(docDetailsPath))
            {
                // Reads UTF-8 lines of the form "key:value"; only the first FontFamily line is
                // used.
                FileStream docDetailsFS = new FileStream(docDetailsPath, FileMode.Open, FileAccess.Read);
                using (StreamReader docDetailsSR = new StreamReader(docDetailsFS, Encoding.UTF8))
                {
                    // init string
                    string line;

                    // read every line in the txt file
                    while ((line = docDetailsSR.ReadLine()) != null)
                    {
                        // split line into key and value
                        // assume key and value are split by a single ":" delimiter
                        string[] keyValue = line.Split(':');

                        // assign key and stored value
                        string key = keyValue.First();
                        // With more than one colon, only the text after the last one is kept; a
                        // line with no colon gives key and value both equal to the whole line.
                        string storedValue = keyValue.Last();

                        // retrieves stored font
                        if (key == "FontFamily")
                        {
                            // Lowercased to match the default "calibri"; if the file lacks
                            // FontFamily, the default from SetDefaults stays.
                            fontName = storedValue.Trim().ToLower(); // force lowercase
                            return;
                        }
                    }
                }
            }
            else
            {
                fontName = "calibri";
                return;
            }
        }
    }
}
