/*
 * Starts a report run. It refuses to begin while EndReport's background thread is still running,
 * and asks the user for an output folder. It then builds an empty report titled "Report" and wraps
 * it in a ReportData with the host context's patient, PDF rendering and the chosen folder. Finally
 * it copies the embedded stylesheet and footer resources into that folder. The copied files are
 * listed in FilesToDelete for later removal, and a static field remembers the chosen folder so the
 * next run's dialog opens there.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml.Serialization;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    public class BeginReport : VisualScriptElement
    {
        /// <summary>
        /// These names serve twice: they are appended to the manifest resource prefix, and they are
        /// the file names written into the destination folder.
        /// </summary>
        private const string ReportStyleCssFileName = "reportstyle.css";
        private const string ReportFooterHtmlFileName = "footer.html";
        private const string ReportHeaderHtmlFileName = "header.html";

        private readonly IVisualScriptElementRuntimeHost m_runtimeHost;
        /// <summary>
        /// With the namespace shown, this is
        /// "CYNOTEC.TPS.VisualScripting.ReportActionPack.ReportHtmlUtil.reportstyle.css". It must
        /// match the embedded resource's name exactly, or WriteResourceToFile gets no stream and
        /// writes an empty file.
        /// </summary>
        private readonly string m_reportStyleCssResourceName = typeof(BeginReport).Namespace + ".ReportHtmlUtil." + ReportStyleCssFileName;
        private readonly string m_reportFooterHtmlResourceName = typeof(BeginReport).Namespace + ".ReportHtmlUtil." + ReportFooterHtmlFileName;


        /// <summary>
        /// Static, so every instance in the process shares it; it stays null until the first
        /// GetDestinationDir call.
        /// </summary>
        private static string sm_previousFolder;
        /// <summary>
        /// This constructor only sets the category tag; it leaves m_runtimeHost null, and
        /// StartReport reads the patient through that field.
        /// </summary>
        public BeginReport()
        {
            CategorizationTag = "Reporting";
        }

        public BeginReport(IVisualScriptElementRuntimeHost host)
        {
            m_runtimeHost = host;
        }

        /// <summary>
        /// If EndReport's thread is running or the folder dialog is cancelled, an
        /// ApplicationException is thrown before any file is written.
        /// </summary>
        [ActionPackExecuteMethod]
        public  ReportData StartReport()
        {
            if (EndReport.IsEndActionThreadRunning)
            {
                throw new ApplicationException("A new report script cannot be started while a previous one is still running.");
            }

            var destination = GetDestinationDir();

            var report = new ReportDocument();
            report.Title = "Report";
            var section = new ReportSection();

            // The destination travels in ReportData so that later elements, such as EmbedImage
            // through reportData.Path, write their files into the same folder.
            var reportData = new ReportData(report, m_runtimeHost.Context.Patient, ReportData.ReportRendering.Pdf, destination);

            // The path is joined with a backslash, e.g. "C:\Reports" gives
            // "C:\Reports\reportstyle.css".
            var styleCssFilepath = destination + "\\" + ReportStyleCssFileName;
            WriteResourceToFile(m_reportStyleCssResourceName, styleCssFilepath);

            var footerHtmlFilepath = destination + "\\" + ReportFooterHtmlFileName;
            WriteResourceToFile(m_reportFooterHtmlResourceName, footerHtmlFilepath);

            // Both copied files are registered so whatever consumes FilesToDelete can remove them
            // after rendering.
            reportData.FilesToDelete.Add(styleCssFilepath);
            reportData.FilesToDelete.Add(footerHtmlFilepath);

            return reportData;
        }
        
        /// <summary>
        /// Uses the user's Personal folder on the first call, then the last accepted folder. The
        /// modal dialog blocks until closed; any result other than OK disposes it and throws, which
        /// cancels the report.
        /// </summary>
        private static string GetDestinationDir()
        {
            if (sm_previousFolder == null)
            {
                sm_previousFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            // Get the destination directory for files.
            var folderBrowserDialog = new FolderBrowserDialog();
            folderBrowserDialog.SelectedPath = sm_previousFolder;
            folderBrowserDialog.Description =
                "Select the destination folder for your report.";
            if (folderBrowserDialog.ShowDialog() != DialogResult.OK)
            {
                folderBrowserDialog.Dispose();
                throw new ApplicationException("No destination folder was selected; the report was cancelled.");
            }
            // The folder is remembered only after the user accepts, so a cancelled dialog keeps
            // the previous default.
            sm_previousFolder = folderBrowserDialog.SelectedPath;
            var destination = folderBrowserDialog.SelectedPath;
            folderBrowserDialog.Dispose();
            return destination;
        }

        /// <summary>
        /// FileMode.Create overwrites an existing file of the same name. If the resource is
        /// missing, the stream is null, and an empty file is still created.
        /// </summary>
        private static void WriteResourceToFile(string resourceName, string fileName)
        {
            using (Stream resource = Assembly.GetExecutingAssembly().
                           GetManifestResourceStream(resourceName))
            using (var file = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            {
                if (resource != null)
                {
                    resource.CopyTo(file);
                }
            }
        }

        public override string DisplayName
        {
            get { return "Begin Report"; }
        }

        public override bool RequiresDetailedView
        {
            get { return false; }
        }
    }
}
