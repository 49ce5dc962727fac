using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// Provides a DesignTimeDetails class for writing report tables to a CSV file
    /// </summary>
    public sealed class ToFile : VisualScriptElement, IDesignTimeDetails
    {
        private const string CsvExtension = ".csv";
        private const string DefaultPrefix = "ToFile";
        private const int MaxWriteTries = 20;
        private const string ElementDetailsDataIsNotSetCannotPerformTheOperationMessage = "Element details data is not set. Cannot perform the operation.";
        private const string CouldNotFindSuitableFileNameMessage = "Could not find suitable name for a file from path ";
        private ToFileDetailsView m_view;
        private ToFileDetailsData m_detailsData;

        /// <summary>
        /// Parameterless constructor for tools
        /// </summary>
        public ToFile()
        {
            CategorizationTag = "Reporting";
            m_detailsData = new ToFileDetailsData();
        }

        /// <summary>
        /// Constructor for runtime.
        /// </summary>
        /// <param name="host"></param>
        public ToFile(IVisualScriptElementRuntimeHost host)
        {
            m_detailsData = new ToFileDetailsData();
        }

        /// <summary>
        /// Main method of the element. Receives a DVH object.
        /// </summary>
        /// <param name="resultOfCalculateDvh"></param>
        [ActionPackExecuteMethod]
        public void ExecuteForDvh(IEnumerable<CYNOTEC.TPS.Common.Model.API.DVHData> resultOfCalculateDvh)
        {
            ValidateDetailsData();
            // A lazily evaluated sequence is materialized once here, so Any() and the table
            // builder do not enumerate the source twice.
            var dvhDatas = resultOfCalculateDvh as IList<CYNOTEC.TPS.Common.Model.API.DVHData> ?? resultOfCalculateDvh.ToList();
            // An empty sequence writes nothing, not even an empty file, and shows no message.
            if (!dvhDatas.Any()) // don't create a file if no data
            {
                return;
            }
            var dvhTables = new List<ReportTable>();
            var dvhTable = ToReport.CreateTableForDvhs(dvhDatas);
            // The DVH table is written without header-row marking; the CSV writer does not look at
            // this flag.
            dvhTable.HasHeaderRow = false;
            dvhTables.Add(dvhTable);
            Execute(dvhTables);
        }

        /// <summary>
        /// Main method of the element. Receives a report to be created from.
        /// </summary>
        /// <param name="tables"></param>
        [ActionPackExecuteMethod]
        public void Execute(List<ReportTable> tables)
        {
            ValidateDetailsData();
            var csvText = CreateCsvText(tables);
            WriteToCsvFile(csvText);
        }

        /// <summary>
        /// Only reports the missing data in a message box; it does not throw, so callers carry on
        /// and WriteToCsvFile returns early on null.
        /// </summary>
        private void ValidateDetailsData()
        {
            if (m_detailsData == null)
            {
                ShowMessageBox(ElementDetailsDataIsNotSetCannotPerformTheOperationMessage);
            }
        }

        /// <summary>
        /// Each table is written as its caption line, its rows, then two line breaks, so tables in
        /// one file are separated by an empty line. A null caption produces an empty line.
        /// </summary>
        private static string CreateCsvText(IEnumerable<ReportTable> tables)
        {
            var csvText = "";
            foreach (var table in tables)
            {
                csvText += table.Caption;
                csvText += Environment.NewLine;
                csvText += GetTableContentAsCsvText(table);
                csvText += Environment.NewLine;
                csvText += Environment.NewLine;
            }
            return csvText;
        }

        /// <summary>
        /// Cells are read in row-major order; the loop runs RowCount * ColumnCount times, so a
        /// table with fewer appended cells than that makes ElementAt throw.
        /// </summary>
        private static string GetTableContentAsCsvText(ReportTable table)
        {
            var r = "";
            // ElementAt is called once per cell here, and the string is grown by concatenation.
            for (var i = 0; i < (table.RowCount * table.ColumnCount); i++)
            {
                r += GetFormattedCsvCellString(table.Cells.ElementAt(i).Text);
                r = AddCsvSeparator(table, i, r);
            }
            return r;
        }

        /// <summary>
        /// A line break follows the last cell of each row and the list separator follows every
        /// other cell. Example: with 3 columns, indices 2, 5 and 8 end rows.
        /// </summary>
        private static string AddCsvSeparator(ReportTable table, int i, string csvText)
        {
            // A cell ends its row when the next index is a multiple of ColumnCount; with
            // ColumnCount 1 every cell is therefore followed by a line break.
            if (((i + 1) % table.ColumnCount) == 0)
            {
                csvText += Environment.NewLine;
            }
            else
            {
                // The separator comes from the current culture, so the same table can be written
                // with ',' or ';' depending on the machine's regional settings.
                csvText +=
                    CultureInfo.CurrentCulture.TextInfo.ListSeparator;// Note: use "," when reading in excel for testing purposes.
            }
            return csvText;
        }

        private void WriteToCsvFile(string csvText)
        {
            var detailsData = m_detailsData;
            if (detailsData == null) return;

            var path = GetFilePath(detailsData.FileNamePrefix, detailsData.FolderPath);
            if (path != null)
            {
                WriteAllText(path, csvText);
            }
            else
            {
                ShowMessageBox(CouldNotFindSuitableFileNameMessage + " " + detailsData.FolderPath);
            }
        }

        /// <summary>
        /// A cell is quoted only when it contains a comma, a quote or a line break, and inner
        /// quotes are doubled. The check does not look for the culture list separator used between
        /// cells.
        /// </summary>
        private static string GetFormattedCsvCellString(string text)
        {
            // A null cell text throws here.
            if (text.IndexOfAny(",\"\n\r".ToCharArray()) > -1)
            {
                text = "\"" + text.Replace("\"", "\"\"") + "\"";
            }
            return text;
        }

        private void WriteAllText(string saveFilePath, string text)
        {
            try
            {
                // Written as UTF-8 through Encoding.UTF8, which includes a byte order mark.
                System.IO.File.WriteAllText(saveFilePath, text, Encoding.UTF8);
            }
            catch (System.IO.IOException e)
            {
                ShowMessageBox(e.Message);
            }
            catch (UnauthorizedAccessException e)
            {
                ShowMessageBox(e.Message);
            }
        }

        private void ShowMessageBox(string message)
        {
            MessageBox.Show(message, DisplayName);
        }

        /// <summary>
        /// Builds "&lt;prefix&gt;_&lt;random&gt;.csv" in the chosen folder and returns null when
        /// every try hits an existing file.
        /// </summary>
        private static string GetFilePath(string fileNamePrefix, string folderPath)
        {
            if (string.IsNullOrWhiteSpace(fileNamePrefix))
            {
                fileNamePrefix = DefaultPrefix;
            }
            // Invalid characters are replaced before the underscore separator is appended.
            // Example: prefix "My plan" becomes "My_plan_".
            var prefix = MakeFilenameValid(fileNamePrefix) + "_";

            // make a start-guess for a filename
            var fileName = GetFileName(prefix, GetPostfix(), CsvExtension);
            
            if (string.IsNullOrWhiteSpace(folderPath))
            {
                // An empty folder setting falls back to the user's Personal (Documents) folder.
                folderPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }

            // The folder path itself is not validated or created here; a missing folder surfaces
            // as an IOException when writing.
            var filePath = System.IO.Path.Combine(folderPath, fileName);

            // Check if file exists:
            for (var i = 0; i < MaxWriteTries; i++)
            {
                if (!System.IO.File.Exists(filePath))
                {
                    break;  //file does not exist, continue with selected path and name.
                }
                // try another file name:
                fileName = GetFileName(prefix, GetPostfix(), CsvExtension);
                filePath = System.IO.Path.Combine(folderPath, fileName);
            }

            // Checked again after the loop because the last candidate from the final iteration has
            // not been tested yet.
            if (System.IO.File.Exists(filePath))
            {
                // Max try count exceeded. Return null to indicate failed operation:
                return null;
            }
            return filePath;
        }

        /// <summary>
        /// GetRandomFileName yields a name like "abcd1234.xyz"; only the part before the dot is
        /// kept as the postfix.
        /// </summary>
        private static string GetPostfix()
        {
            return System.IO.Path.GetFileNameWithoutExtension(System.IO.Path.GetRandomFileName());
        }

        private static string GetFileName(string fileNamePrefix, string fileNamePostfix, string fileEnding)
        {
            return fileNamePrefix + fileNamePostfix + fileEnding;
        }

        /// <summary>
        /// Spaces, '&amp;' and '+' are replaced as well as invalid name characters, so the prefix
        /// keeps only characters the file system accepts.
        /// </summary>
        private static string MakeFilenameValid(string s)
        {
            var chars = System.IO.Path.GetInvalidFileNameChars();
            foreach (var c in chars)
            {
                s = s.Replace(c, '_');
            }

            // Also replace some characters that make filename parsing harder:
            s = s.Replace(' ', '_');
            s = s.Replace('&', '_');
            s = s.Replace('+', '_');

            return s;
        }

        /// <summary>
        /// IDesignTimeData
        /// </summary>
        UserControl IDesignTimeDetails.View
        {
            // The view is created once and filled from the current details data on first access.
            get
            {
                if (m_view != null)
                {
                    return m_view;
                }
                m_view = new ToFileDetailsView();
                SetDataToView();
                return m_view;
            }
        }

        object IDesignTimeDetails.Data
        {
            get
            {
                // Reading Data first copies the current view contents into the details data, so
                // callers get the edited values.
                GetDataFromView();
                return m_detailsData;
            }
            set
            {
                // A value of another type sets the details data to null, which later makes
                // ValidateDetailsData show its message.
                m_detailsData = value as ToFileDetailsData;
                SetDataToView();
            }
        }

        void SetDataToView()
        {
            if (m_detailsData == null || m_view == null)
            {
                return;
            }

            // convert data to GUI:
            m_view.FolderPath = m_detailsData.FolderPath;
            m_view.FileNamePrefix = m_detailsData.FileNamePrefix;
        }

        void GetDataFromView()
        {
            if (m_detailsData == null || m_view == null)
            {
                return;
            }
            // convert GUI to details:
            m_detailsData.FolderPath = m_view.FolderPath;
            m_detailsData.FileNamePrefix = m_view.FileNamePrefix;
        }

        System.Type IDesignTimeDetails.DataType
        {
            get { return typeof(ToFileDetailsData); }
        }

        Type[] IDesignTimeDetails.IncomingType { get; set; }

        /// <summary>
        /// Sets the name of the component to be visible in the ToolBox (the area where elements for VS can be selected.)
        /// </summary>
        public override string DisplayName { get { return "To File"; } }

        public override bool RequiresDetailedView { 
            get 
            {
                return true;
            }
        }

        /// <summary>
        /// Returns a reference to the design time details object.
        /// </summary>
        public override IDesignTimeDetails DesignTimeDetails
        {
            get { return this; }
        }

        public void SaveChanges()
        {
            GetDataFromView();
        }

        public void DiscardChanges()
        {
            // Invalid or null stored values are reset to empty in both the data and the view. This
            // dereferences m_view and m_detailsData without null checks.
            if (m_detailsData.FolderPath != null && IsFolderPathNameValid(m_detailsData.FolderPath))
            {
                m_view.FolderPath = m_detailsData.FolderPath;
            }
            else
            {
                m_detailsData.FolderPath = "";
                m_view.FolderPath = "";
            }
            if (m_detailsData.FileNamePrefix != null && IsFileNameValid(m_detailsData.FileNamePrefix))
            {
                m_view.FileNamePrefix = m_detailsData.FileNamePrefix;
            }
            else
            {
                m_detailsData.FileNamePrefix = "";
                m_view.FileNamePrefix = "";
            }
        }

        /// <summary>
        /// Gets or sets the dose unit that is defined in the Eclipse Scripting API root script object.
        /// The unit can be modified by the user in the Script Editor user settings.
        /// </summary>
        public DoseValue.DoseUnit EclipseDoseUnit { get; set; }

        private static bool IsFileNameValid(string filename)
        {
            return System.IO.Path.GetInvalidFileNameChars().All(a => !filename.Contains(a));
        }

        private static bool IsFolderPathNameValid(string path)
        {
            return System.IO.Path.GetInvalidPathChars().All(a => !path.Contains(a));
        }

        /// <summary>
        /// Returns true if the content of the element is ok.
        /// </summary>
        public bool IsContentValid
        {
            // A null value in either view field counts as valid; otherwise both the folder and the
            // prefix must be free of invalid characters.
            get { return (m_view.FolderPath == null || m_view.FileNamePrefix == null) || 
                (IsFolderPathNameValid(m_view.FolderPath) && IsFileNameValid(m_view.FileNamePrefix)); }
        }
    }

    [Serializable]
    [System.Xml.Serialization.XmlRoot("DetailsData")]
    public class ToFileDetailsData
    {
        /// <summary>
        /// The selected folder path of the file to be written.
        /// </summary>
        public string FolderPath { get; set; }
        /// <summary>
        /// The file name prefix of the file to be written.
        /// </summary>
        public string FileNamePrefix { get; set; }

    }
}
