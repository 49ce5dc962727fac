// Stands in for ActiveReports' Barcode (report renderer stand-in): the coded text is printed as text.
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Barcode : TextControl
    {
        public BarCodeStyle Style { get; set; }
    }
}
