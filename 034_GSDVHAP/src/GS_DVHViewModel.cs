/*
 * Renders a dose-volume histogram for a plan into a WPF BitmapImage as soon as the view model is
 * constructed. The constructor stores the plan and a default font. GenerateImage then reads an
 * optional font override from a text file beside the assembly and draws one cumulative curve per
 * structure with ScottPlot. It renders the legend separately, places plot and legend side by side
 * on a white bitmap, and decodes the result into DvhImage. The plan needs a dose and a structure
 * set for rendering to run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using System.Drawing;
using ScottPlot;
using ScottPlot.Drawing;
using ScottPlot.Renderable;
using System.Windows.Media.Imaging;
using System.IO;
using Font = ScottPlot.Drawing.Font;

namespace GS_DVHAP
{
    public class GS_DVHViewModel
    {
        private PlanSetup _plan;
        private BitmapImage _dvhImage;

        /// <summary>
        /// Resolves to Resources/Temp/DocumentDetails.txt under the folder of the running assembly;
        /// getDocumentDetails reads it.
        /// </summary>
        public string docDetailsPath => Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), "Resources", "Temp", "DocumentDetails.txt");
        private string fontName { get; set; }
        public PlanSetup Plan
        {
            get { return _plan; }
            set { _plan = value; }
        }
        public BitmapImage DvhImage
        {
            get { return _dvhImage; }
            set { _dvhImage = value; }
        }

        public GS_DVHViewModel(PlanSetup planSetup)
        {
            _plan = null;
            // SetDefaults must run before GenerateImage, because GenerateImage reads _plan and
            // falls back on the default font name.
            SetDefaults(planSetup);
            GenerateImage();
        }

        public void SetDefaults(PlanSetup planSetup)
        {
            _plan = planSetup;
            _dvhImage = new BitmapImage();
            fontName = "calibri";
        }

        public void GenerateImage()
        {
            int fontSize = 64;
            int lineWidth = 10;
            // The canvas is 2400 by 1800 pixels, so fonts and line widths are scaled up to match.
            Plot tempPlot = new Plot(2400, 1800);
            Dose dose = _plan.Dose;
            // May replace fontName from the details file before the font object below copies it.
            getDocumentDetails();
            Font font = new Font
            {
                Name = fontName,
                Bold = true
            };

            tempPlot.Title("DVH for Plan " + _plan.Id, true, null, fontSize * 1.2f, font.Name);
            Axis xAxis = tempPlot.XAxis;
            xAxis.Label(string.Format($"Dose ({_plan.TotalDose.Unit})"), null, fontSize, true, font.Name);
            xAxis.Line(null, null, lineWidth / 2);
            Axis yAxis = tempPlot.YAxis;
            yAxis.Label("Volume (%)", null, fontSize, true, font.Name);
            yAxis.Line(null, null, lineWidth / 2);
            List<Structure> structureList = new List<Structure>();
            structureList = _plan.StructuresSelectedForDvh.ToList();
            // If the plan has no structures selected for DVH, it falls back to two kinds of
            // structure. The first is any structure whose DICOM type contains "TV" in any case,
            // such as PTV or CTV. The second is a non-empty structure whose type is exactly
            // "ORGAN", and that match is case-sensitive.
            if (!structureList.Any())
            {
                structureList = _plan.StructureSet.Structures.Where(st =>
                    st.DicomType.ToUpper().Contains("TV") ||
                    (st.DicomType.Equals("ORGAN") && !st.IsEmpty)).ToList();
            }
            foreach (Structure structure in structureList)
            {
                // Requests absolute dose on the x axis and relative volume in percent on the y
                // axis, which matches the 0 to 100 y limits set later.
                DVHData dvh = _plan.GetDVHCumulativeData(structure, DoseValuePresentation.Absolute, VolumePresentation.Relative, 1);
                if (dvh == null)
                {
                    // A marker of size 0 draws nothing visible, but the label still puts the
                    // structure into the legend, tagged as having no DVH.
                    tempPlot.AddPoint(0, 100, Color.Red, 0, MarkerShape.filledCircle, structure.Id.ToUpper().Trim() + "-(null DVH)");
                    continue;
                }
                int count = dvh.CurveData.Length;
                double[] xData = new double[count];
                double[] yData = new double[count];
                for (int i = 0; i < count; ++i)
                {
                    xData[i] = dvh.CurveData[i].DoseValue.Dose;
                    yData[i] = dvh.CurveData[i].Volume;
                }
                // Copies the structure's ARGB channels into a System.Drawing color so the curve
                // matches the structure's display color.
                Color color = Color.FromArgb(structure.Color.A, structure.Color.R, structure.Color.G, structure.Color.B);
                tempPlot.AddScatterLines(xData, yData, color: color, lineWidth: lineWidth, lineStyle: LineStyle.Solid, label: structure.Id.ToUpper().Trim());
            }
            tempPlot.SetAxisLimitsY(yMin: 0, yMax: 100);
            // Zero margins make the axes end exactly at the data range on x and at 0 to 100 on y.
            tempPlot.Margins(x: 0, y: 0);
            tempPlot.Grid(null, Color.Gray);
            xAxis.MajorGrid(null, null, lineWidth / 3, LineStyle.Dot);
            yAxis.MajorGrid(null, null, lineWidth / 3, LineStyle.Dot);
            xAxis.TickLabelStyle(null, font.Name, fontSize * 0.75f, true);
            yAxis.TickLabelStyle(null, font.Name, fontSize * 0.75f, true);
            Axis yAxis2 = tempPlot.YAxis2;
            Axis xAxis2 = tempPlot.XAxis2;
            yAxis2.Line(null, null, lineWidth / 2);
            xAxis2.Line(null, null, lineWidth / 2);
            // The plot is rendered before the legend is configured, so this bitmap holds only the
            // curves and axes; the legend is rendered on its own below.
            Bitmap dvhBM = tempPlot.GetBitmap(lowQuality: false);
            var legend = tempPlot.Legend(true, Alignment.LowerCenter);
            legend.FontBold = true;
            legend.FontName = font.Name;
            legend.FontSize = fontSize * 0.6f;

            legend.Location = Alignment.LowerLeft;
            legend.Orientation = ScottPlot.Orientation.Horizontal;
            Bitmap legendBM = tempPlot.RenderLegend();
            bool isLegendOnSameRow = true;
            if (isLegendOnSameRow)
            {
                legend.Orientation = ScottPlot.Orientation.Vertical;
                legendBM = tempPlot.RenderLegend();
                isLegendOnSameRow = true;
            }
            int totalWidth, totalHeight;
            if (isLegendOnSameRow)
            {
                // For example, with a 2400×1800 plot and a 300×500 legend, the result is
                // 2700×1800.
                totalWidth = dvhBM.Width + legendBM.Width;
                totalHeight = Math.Max(dvhBM.Height, legendBM.Height);
            }
            else
            {
                totalWidth = dvhBM.Width;
                totalHeight = dvhBM.Height + legendBM.Height;
            }
            Bitmap bmap = new Bitmap(width: totalWidth, height: totalHeight);
            using (System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bmap))
            {
                g.Clear(Color.White);
                g.DrawImage(dvhBM, 0, 0);
                if (isLegendOnSameRow)
                {
                    // The legend goes to the right of the plot, centred vertically. In the example
                    // above its top sits at (1800 − 500) / 2 = 650, and a legend taller than the
                    // plot starts at 0.
                    g.DrawImage(legendBM, dvhBM.Width, Math.Max(0, dvhBM.Height - legendBM.Height) / 2);
                }
                else
                {
                    g.DrawImage(legendBM, Math.Abs(dvhBM.Width - legendBM.Width) / 2, dvhBM.Height);
                }
            }
            MemoryStream memStream = new MemoryStream();
            // The bitmap is saved as BMP into memory so WPF can decode it without writing a file.
            bmap.Save(memStream, System.Drawing.Imaging.ImageFormat.Bmp);
            BitmapImage imageStream = new BitmapImage();
            imageStream.BeginInit();
            // Save leaves the stream position at the end, so it is rewound before BitmapImage
            // reads from StreamSource.
            memStream.Seek(0, SeekOrigin.Begin);
            imageStream.StreamSource = memStream;
            imageStream.EndInit();
            _dvhImage = imageStream;
        }

        private void getDocumentDetails()
        {
            // If the file is missing, the font name is reset to "calibri". If the file exists but
            // has no FontFamily line, the name keeps its current value.
            if (System.IO.File.Exists(docDetailsPath))
            {
                FileStream fs = new FileStream(docDetailsPath, FileMode.Open, FileAccess.Read);
                using (StreamReader sr = new StreamReader(fs, Encoding.UTF8))
                {
                    string s;
                    while ((s = sr.ReadLine()) != null)
                    {
                        // Splits on ':' and keeps the first and last parts. "FontFamily: Arial"
                        // gives the key "FontFamily" and the value " Arial", which becomes
                        // "arial". A line without a colon yields the whole line as both key and
                        // value.
                        string keyS = s.Split(':').First();
                        string valS = s.Split(':').Last();
                        if (keyS == "FontFamily")
                        {
                            fontName = valS.Trim().ToLower();
                            // Stops at the first FontFamily line. Disposing the reader also closes
                            // the underlying FileStream.
                            return;
                        }
                        else continue;
                    }
                }
            }
            else fontName = "calibri";
        }
    }
}
