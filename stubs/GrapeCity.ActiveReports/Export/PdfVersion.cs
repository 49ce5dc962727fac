// Stands in for ActiveReports' PdfVersion enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Export.Pdf.Section
{
    public enum PdfVersion
    {
        Pdf11, Pdf12, Pdf13, Pdf14, Pdf15, Pdf16, Pdf17
    }
}
