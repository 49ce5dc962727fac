// Stands in for DataDynamics ActiveReports' TextExport (report renderer stand-in): writes the document's rows as delimited text.
using System.IO;
using System.Text;

namespace DataDynamics.ActiveReports.Export.Text
{
    public class TextExport
    {
        public string TextDelimiter { get; set; } = ",";

        public void Export(Document.Document document, string filePath)
        {
            var text = new StringBuilder();
            foreach (Document.Page page in document.Pages)
                foreach (var row in page.Rows) text.Append(string.Join(TextDelimiter, row)).Append("\r\n");
            File.WriteAllText(filePath, text.ToString(), Encoding.UTF8);
        }
    }
}
