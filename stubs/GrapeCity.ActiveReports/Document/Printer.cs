// Stands in for ActiveReports' Printer settings of a document (report renderer stand-in).
namespace GrapeCity.ActiveReports.Document
{
    public class Printer
    {
        public string PrinterName { get; set; } = "";
    }
}
