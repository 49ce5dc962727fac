/*
 * Holds the per-beam values that a field display binds to: bool flags that gate each section,
 * preformatted strings for the field geometry, numeric angles and dose rate, and bitmaps for the
 * images. It is a plain bag of auto-properties with no change notification, filled once when a
 * FieldDisplayViewModel is constructed.
 */
using System.Windows.Media.Imaging;

namespace FieldDetailAP.Models
{
    public class FieldDetailModel
    {
        // Field details
        public bool bFieldDetails { get; set; }
        public string FieldId { get; set; }
        public string FieldName { get; set; }
        public string Technique { get; set; }
        public string Energy { get; set; }
        public string Machine { get; set; }
        public string MLCPlanType { get; set; }
        public double DoseRate { get; set; }        
        public string ToleranceTable { get; set; }
        public string FieldAttachments { get; set; }

        // Field geometry
        public bool bFieldGeometry { get; set; }
        /// <summary>
        /// Geometry values are kept as text that is already divided by 10 and rounded to one
        /// decimal, so the view shows them without further formatting.
        /// </summary>
        public string FieldX { get; set; }
        public string FieldY { get; set; }
        public string X1 { get; set; }
        public string X2 { get; set; }
        public string Y1 { get; set; }
        public string Y2 { get; set; }
        public string Isocenter { get; set; }
        public string MU { get; set; }
        public string SSD { get; set; }
        public string Gantry { get; set; }
        public double Collimator { get; set; }
        public double CouchAngle { get; set; }
        public string FieldLogs { get; set; }

        /// <summary>
        /// When a setup field has no reference image, DRR stays null and DRRMessage holds the text
        /// instead, while ShowDRR is still true.
        /// </summary>
        public BitmapSource DRR { get; set; }
        public bool ShowDRR { get; set; }
        public string DRRMessage { get; set; }


        public bool ShowFluence { get; set; }
        public BitmapSource Fluence { get; set; }

        public bool ShowBEV { get; set; }
        public BitmapSource BEV { get; set; }
    }
}
