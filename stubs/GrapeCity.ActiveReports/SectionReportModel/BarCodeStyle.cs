// Stands in for ActiveReports' BarCodeStyle enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.SectionReportModel
{
    public enum BarCodeStyle
    {
        None, Code39, Code128, QRCode
    }
}
