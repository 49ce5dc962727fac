// Stands in for ActiveReports' RtfExport (report renderer stand-in): writes the document's rows as plain RTF paragraphs.
using System.IO;
using System.Text;
using GrapeCity.ActiveReports.Document;

namespace GrapeCity.ActiveReports.Export.Word.Section
{
    public class RtfExport
    {
        public void Export(SectionDocument document, string filePath)
        {
            var rtf = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 Arial;}}\\fs18\n");
            foreach (var row in DocumentText.Rows(document))
            {
                for (int i = 0; i < row.Length; i++)
                {
                    if (i > 0) rtf.Append("\\tab ");
                    foreach (char c in row[i])
                    {
                        if (c == '\\' || c == '{' || c == '}') rtf.Append('\\').Append(c);
                        else if (c > 127) rtf.Append("\\u").Append((int)c).Append('?');
                        else if (c == '\n') rtf.Append("\\line ");
                        else if (c != '\r') rtf.Append(c);
                    }
                }
                rtf.Append("\\par\n");
            }
            rtf.Append('}');
            File.WriteAllText(filePath, rtf.ToString(), Encoding.ASCII);
        }
    }
}
