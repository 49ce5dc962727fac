// Stands in for ActiveReports' TextExport (report renderer stand-in): writes the document's rows as delimited text.
using System.IO;
using System.Text;
using GrapeCity.ActiveReports.Document;

namespace GrapeCity.ActiveReports.Export.Text.Section
{
    public class TextExport
    {
        public string TextDelimiter { get; set; } = ",";

        public void Export(SectionDocument document, string filePath)
        {
            var text = new StringBuilder();
            foreach (var row in DocumentText.Rows(document)) text.Append(string.Join(TextDelimiter, row)).Append("\r\n");
            File.WriteAllText(filePath, text.ToString(), Encoding.UTF8);
        }
    }
}
