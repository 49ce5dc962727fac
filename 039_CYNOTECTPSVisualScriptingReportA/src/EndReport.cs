/*
 * Execute either writes the report on the caller's thread or hands the job to a new STA thread
 * that first runs the end action's window. The static running flag is shared with BeginReport
 * through IsEndActionThreadRunning. WriteReport builds the page in one StringBuilder in a fixed
 * order: head with the stylesheet inlined, header template with its placeholders filled in, one
 * div per section, then the footer. The page is saved only after that, and the queued files are
 * deleted last, since images have already been copied into the page as base64 data. Templates come
 * from the report folder, or else from the embedded resources.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// Last reporting step. It runs the end action of the report (the screenshot window of
    /// EmbedScreenshot) and writes the report document as an HTML file, with the stylesheet,
    /// header and footer of BeginReport, to the report folder. Then the files queued in
    /// FilesToDelete are removed.
    /// </summary>
    public class EndReport : VisualScriptElement
    {
        /// <summary>
        /// These three names are looked up first in the report folder and then as embedded
        /// resources below ".ReportHtmlUtil.".
        /// </summary>
        private const string ReportStyleCssFileName = "reportstyle.css";
        private const string ReportFooterHtmlFileName = "footer.html";
        private const string ReportHeaderHtmlFileName = "header.html";

        /// <summary>
        /// Volatile because the end action thread clears the flag while other threads read it.
        /// Execute sets it before starting the thread, so a check made right after Execute returns
        /// already sees true.
        /// </summary>
        private static volatile bool sm_endActionThreadRunning;

        public EndReport()
        {
            // Only the design-time constructor sets the tag; the run-time one ignores its host.
            CategorizationTag = "Reporting";
        }

        public EndReport(IVisualScriptElementRuntimeHost host)
        {
        }

        /// <summary>
        /// True while the end action of an earlier report is still open; BeginReport refuses to
        /// start then.
        /// </summary>
        public static bool IsEndActionThreadRunning
        {
            get { return sm_endActionThreadRunning; }
        }

        [ActionPackExecuteMethod]
        public void Execute(ReportData reportData)
        {
            if (reportData == null)
            {
                throw new ArgumentNullException("reportData");
            }
            // With no end action there is nothing to wait for, so the report is written at once
            // and the flag is never touched.
            if (reportData.EndAction == null)
            {
                WriteReport(reportData);
                return;
            }
            // The end action shows a window of its own, so it gets an STA thread; the report is
            // written once that window is closed, when the screenshots it takes exist.
            sm_endActionThreadRunning = true;
            var thread = new Thread(() => RunEndActionAndWriteReport(reportData));
            // A WPF window can only be created and shown on an STA thread, and a thread's
            // apartment must be set before Start.
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }

        private static void RunEndActionAndWriteReport(ReportData reportData)
        {
            try
            {
                // The window sizes itself to whatever the end action puts into it and stays above
                // other windows.
                var window = new Window { Title = "Report", SizeToContent = SizeToContent.WidthAndHeight, Topmost = true };
                reportData.EndAction(window, reportData.EndActionData);
                // ShowDialog runs the window's message loop and blocks this thread until the
                // window closes, so WriteReport comes after the screenshots.
                window.ShowDialog();
                WriteReport(reportData);
            }
            finally
            {
                // Cleared in finally, so a throwing end action or failed write does not leave
                // BeginReport refusing for good.
                sm_endActionThreadRunning = false;
            }
        }

        /// <summary>
        /// Writes "&lt;Title&gt;.html" to the report folder and returns its path.
        /// </summary>
        internal static string WriteReport(ReportData reportData)
        {
            var report = reportData.ReportDocument;
            var html = new StringBuilder();
            html.AppendLine("<!DOCTYPE html>");
            html.AppendLine("<html><head><meta charset=\"utf-8\" /><title>" + Encode(report.Title) + "</title>");
            // The stylesheet is inlined, so the HTML file does not depend on the CSS file next to
            // it.
            html.AppendLine("<style>" + ReadReportFile(reportData.Path, ReportStyleCssFileName) + "</style></head><body>");

            // Header images are collected from all sections here, and AppendItem skips them, so
            // each image appears once.
            var headerImages = report.Sections.SelectMany(s => s.Items).OfType<ReportImage>().Where(i => i.InsertToHeader);
            // Built as "LastName, FirstName (Id)"; with no patient, the {patient} placeholder
            // becomes empty.
            var patient = reportData.Patient == null ? string.Empty :
                reportData.Patient.LastName + ", " + reportData.Patient.FirstName + " (" + reportData.Patient.Id + ")";
            // Images are inserted as raw tags, while title and patient are encoded. A placeholder
            // missing from the template simply leaves it unchanged.
            html.AppendLine(ReadReportFile(reportData.Path, ReportHeaderHtmlFileName)
                .Replace("{images}", string.Concat(headerImages.Select(i => ImageTag(i))))
                .Replace("{title}", Encode(report.Title))
                .Replace("{patient}", Encode(patient)));

            foreach (var section in report.Sections)
            {
                html.AppendLine("<div class=\"section\">");
                if (!string.IsNullOrEmpty(section.Header))
                {
                    html.AppendLine("<h2>" + Encode(section.Header) + "</h2>");
                }
                foreach (var item in section.Items)
                {
                    AppendItem(html, item);
                }
                html.AppendLine("</div>");
            }
            html.AppendLine(ReadReportFile(reportData.Path, ReportFooterHtmlFileName));
            html.AppendLine("</body></html>");

            // A null title gives "Report.html"; a report with an existing title overwrites that
            // file.
            var path = Path.Combine(reportData.Path, (report.Title ?? "Report") + ".html");
            // Encoding.UTF8 writes a byte order mark before the text, which matches the utf-8 meta
            // tag.
            File.WriteAllText(path, html.ToString(), Encoding.UTF8);

            // Where runs lazily, so File.Exists is checked just before each delete. A path listed
            // twice is skipped the second time.
            foreach (var file in reportData.FilesToDelete.Where(File.Exists))
            {
                File.Delete(file);
            }
            return path;
        }

        private static void AppendItem(StringBuilder html, IReportSectionItem item)
        {
            // Each item is tested against every type with no else. An item of none of these types
            // adds nothing.
            var paragraph = item as ReportTextParagraph;
            if (paragraph != null)
            {
                html.AppendLine("<h3>" + Encode(paragraph.Header) + "</h3><p>" + Encode(paragraph.Text) + "</p>");
            }
            var image = item as ReportImage;
            // Header images were already placed by WriteReport.
            if (image != null && !image.InsertToHeader)
            {
                html.AppendLine("<figure>" + ImageTag(image) + "<figcaption>" + Encode(image.Caption) + "</figcaption></figure>");
            }
            var propertyList = item as ReportPropertyList;
            if (propertyList != null)
            {
                // A property list becomes a two-column table, with the key as the row header and
                // the value as the cell.
                html.AppendLine("<table><caption>" + Encode(propertyList.Caption) + "</caption>");
                foreach (var pair in propertyList.Items)
                {
                    html.AppendLine("<tr><th>" + Encode(pair.Key) + "</th><td>" + Encode(pair.Value) + "</td></tr>");
                }
                html.AppendLine("</table>");
            }
            var table = item as ReportTable;
            if (table != null)
            {
                AppendTable(html, table);
            }
            var pdf = item as ReportEmbedPdfDocument;
            if (pdf != null)
            {
                html.AppendLine("<p class=\"embedded-pdf\">Embedded document: <a href=\"" + Encode(new Uri(pdf.Path).AbsoluteUri) + "\">" + Encode(Path.GetFileName(pdf.Path)) + "</a></p>");
            }
        }

        private static void AppendTable(StringBuilder html, ReportTable table)
        {
            html.AppendLine("<table><caption>" + Encode(table.Caption) + "</caption>");
            foreach (var row in table.Rows)
            {
                // The header row is found by RowNumber 0, not by its position in Rows.
                var tag = table.HasHeaderRow && row.RowNumber == 0 ? "th" : "td";
                html.Append("<tr>");
                foreach (var cell in row.Cells)
                {
                    html.Append("<" + tag + CellStyle(cell) + ">" + Encode(cell.Text) + "</" + tag + ">");
                }
                html.AppendLine("</tr>");
            }
            html.AppendLine("</table>");
        }

        /// <summary>
        /// The image goes into the page as data, so the file may be deleted afterwards. A missing
        /// file gives an empty img element.
        /// </summary>
        private static string ImageTag(ReportImage image)
        {
            // The media type comes from the extension, ignoring case. For example, shot.PNG gives
            // image/png, while shot.bmp or any other extension gives image/jpeg.
            var source = File.Exists(image.PngFilepath)
                ? "data:image/" + (Path.GetExtension(image.PngFilepath).TrimStart('.').ToLowerInvariant() == "png" ? "png" : "jpeg") + ";base64," + Convert.ToBase64String(File.ReadAllBytes(image.PngFilepath))
                : string.Empty;
            // Zero or negative sizes are left out, so the browser uses the image's own size.
            var size = (image.Width > 0 ? " width=\"" + image.Width + "\"" : string.Empty) + (image.Height > 0 ? " height=\"" + image.Height + "\"" : string.Empty);
            return "<img src=\"" + source + "\"" + size + " alt=\"" + Encode(image.Caption) + "\" />";
        }

        private static string CellStyle(ReportTableCell cell)
        {
            var style = string.Empty;
            if (cell.BackgroundColor.HasValue)
            {
                style += "background-color:" + HtmlColor(cell.BackgroundColor.Value) + ";";
            }
            if (cell.ForegroundColor.HasValue)
            {
                style += "color:" + HtmlColor(cell.ForegroundColor.Value) + ";";
            }
            // With no colours there is no style attribute; with both, it reads
            // "background-color:#rrggbb;color:#rrggbb;".
            return style.Length == 0 ? string.Empty : " style=\"" + style + "\"";
        }

        private static string HtmlColor(System.Windows.Media.Color color)
        {
            // Alpha is dropped; for example, R 255, G 128, B 0 gives "#ff8000".
            return string.Format(CultureInfo.InvariantCulture, "#{0:x2}{1:x2}{2:x2}", color.R, color.G, color.B);
        }

        /// <summary>
        /// Reads a file BeginReport wrote to the report folder, or the embedded original when it
        /// is not there.
        /// </summary>
        private static string ReadReportFile(string folder, string fileName)
        {
            var path = Path.Combine(folder, fileName);
            // The folder copy wins, so editing it there changes later reports.
            if (File.Exists(path))
            {
                return File.ReadAllText(path);
            }
            // The name is this namespace plus ".ReportHtmlUtil." plus the file name. A missing
            // resource gives a null stream, and StreamReader then throws.
            using (var resource = Assembly.GetExecutingAssembly().GetManifestResourceStream(typeof(EndReport).Namespace + ".ReportHtmlUtil." + fileName))
            using (var reader = new StreamReader(resource))
            {
                return reader.ReadToEnd();
            }
        }

        private static string Encode(string text)
        {
            // Null becomes an empty string; HtmlEncode escapes characters such as <, >, & and
            // quotes.
            return WebUtility.HtmlEncode(text ?? string.Empty);
        }

        public override string DisplayName
        {
            get { return "End Report"; }
        }
    }
}
