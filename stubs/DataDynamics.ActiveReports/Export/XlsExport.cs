// Stands in for DataDynamics ActiveReports' XlsExport (report renderer stand-in): each row of the document becomes a sheet row through the SpreadBuilder stand-in.
namespace DataDynamics.ActiveReports.Export.Xls
{
    public class XlsExport
    {
        public void Export(Document.Document document, string filePath)
        {
            var wb = new SpreadBuilder.Workbook();
            var sheet = wb.Sheets.AddNew();
            int r = 0;
            foreach (Document.Page page in document.Pages)
                foreach (var row in page.Rows)
                {
                    for (int c = 0; c < row.Length; c++) sheet.Cell(r, c).SetValue(row[c]);
                    r++;
                }
            wb.Save(filePath);
        }
    }
}
