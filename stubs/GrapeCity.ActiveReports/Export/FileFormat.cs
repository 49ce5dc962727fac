// Stands in for ActiveReports' FileFormat enumeration (report renderer stand-in).
namespace GrapeCity.ActiveReports.Export.Excel.Section
{
    public enum FileFormat
    {
        Xls97Plus, Xls95, Xlsx
    }
}
