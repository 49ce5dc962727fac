// Stands in for DataDynamics ActiveReports' HtmlExport (report renderer stand-in): writes the document's rows as an HTML table.
using System.IO;
using System.Net;
using System.Text;

namespace DataDynamics.ActiveReports.Export.Html
{
    public class HtmlExport
    {
        public void Export(Document.Document document, string filePath)
        {
            var html = new StringBuilder("<html><body><table>\n");
            foreach (Document.Page page in document.Pages)
                foreach (var row in page.Rows)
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
