// Stands in for ActiveReports' XlsExport (report renderer stand-in): each row of the document becomes a sheet row through the SpreadBuilder stand-in.
using GrapeCity.ActiveReports.Document;

namespace GrapeCity.ActiveReports.Export.Excel.Section
{
    public class XlsExport
    {
        public FileFormat FileFormat { get; set; }

        public void Export(SectionDocument document, string filePath)
        {
            var wb = new SpreadBuilder.Workbook();
            var sheet = wb.Sheets.AddNew();
            int r = 0;
            foreach (var row in DocumentText.Rows(document))
            {
                for (int c = 0; c < row.Length; c++) sheet.Cell(r, c).SetValue(row[c]);
                r++;
            }
            wb.Save(filePath);
        }
    }
}
