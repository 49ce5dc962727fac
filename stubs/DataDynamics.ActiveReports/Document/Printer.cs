// Stands in for DataDynamics ActiveReports' Printer settings of a Document (report renderer stand-in).
namespace DataDynamics.ActiveReports.Document
{
    public class Printer
    {
        public string PrinterName { get; set; } = "";
    }
}
