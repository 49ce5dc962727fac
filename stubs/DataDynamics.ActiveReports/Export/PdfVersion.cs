// Stands in for DataDynamics ActiveReports' PdfVersion enumeration (report renderer stand-in).
namespace DataDynamics.ActiveReports.Export.Pdf
{
    public enum PdfVersion
    {
        Pdf13, Pdf12, Pdf11
    }
}
