// Stands in for ActiveReports' HtmlExport (report renderer stand-in): writes the document's rows as an HTML table.
using System.IO;
using System.Net;
using System.Text;
using GrapeCity.ActiveReports.Document;

namespace GrapeCity.ActiveReports.Export.Html.Section
{
    public class HtmlExport
    {
        public void Export(SectionDocument document, string filePath)
        {
            var html = new StringBuilder("<html><body><table>\n");
            foreach (var row in DocumentText.Rows(document))
            {
                html.Append("<tr>");
                foreach (var cell in row) html.Append("<td>").Append(WebUtility.HtmlEncode(cell)).Append("</td>");
                html.Append("</tr>\n");
            }
            html.Append("</table></body></html>\n");
            File.WriteAllText(filePath, html.ToString(), Encoding.UTF8);
        }
    }
}
