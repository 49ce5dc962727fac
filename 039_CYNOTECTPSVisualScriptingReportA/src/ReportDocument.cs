using System.Collections.Generic;
using System.Linq;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// Normal text that will be inserted to the report.
    /// </summary>
    public class ReportTextParagraph : IReportSectionItem
    {
        /// <summary>
        /// Header of the paragraph.
        /// </summary>
        public string Header { get; set; }
        /// <summary>
        /// Text of the report.
        /// </summary>
        public string Text { get; set; }
    }

    /// <summary>
    /// An image rendered to the report.
    /// </summary>
    public class ReportImage : IReportSectionItem
    {
        /// <summary>
        /// The caption of the image.
        /// </summary>
        public string Caption { get; set; }
        /// <summary>
        /// The filepath of the png image file.
        /// </summary>
        public string PngFilepath { get; set; }
        /// <summary>
        /// Should the image be inserted to the page header.
        /// </summary>
        public bool InsertToHeader { get; set; }
        /// <summary>
        /// Requested width of the image on a page. If value is &lt; 0 original width will be used
        /// </summary>
        public int Width { get; set; }
        /// <summary>
        /// Requested height of the image on a page. If value is &lt; 0 original height will be used
        /// </summary>
        public int Height { get; set; }
    }

    /// <summary>
    /// Content of a table cell
    /// </summary>
    public class ReportTableCell
    {
        public string Text { get; set; }
        public System.Windows.Media.Color? BackgroundColor { get; set; }
        public System.Windows.Media.Color? ForegroundColor { get; set; }
    }

    public class ReportPropertyList : IReportSectionItem
    {
        public ReportPropertyList()
        {
            Items = new List<KeyValuePair<string, string>>();
        }
        public string Caption { get; set; }
        public List<KeyValuePair<string, string>> Items;
    }

    /// <summary>
    /// Content of a table row.
    /// </summary>
    public class ReportTableRow
    {
        /// <summary>
        /// Keeps the sequence it is given; ReportTable passes a lazy Skip/Take query, so edits to a
        /// cell reached through this row change the table's own cell object.
        /// </summary>
        private readonly System.Collections.Generic.IEnumerable<ReportTableCell> m_cells;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="rowNumber"></param>
        /// <param name="cells"></param>
        public ReportTableRow(int rowNumber, IEnumerable<ReportTableCell> cells)
        {
            RowNumber = rowNumber;
            m_cells = cells;
        }
         /// <summary>
        /// Allows access to the cells using array notation. E.g. cell = row[10];
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
         public ReportTableCell this[int index]
         {
             // ElementAt walks the sequence on every call, so indexing is linear in the column
             // index.
             get { return m_cells.ElementAt(index); }
         }

         /// <summary>
         /// The zero based row number.
         /// </summary>
        public int RowNumber { get; private set; }

        /// <summary>
        /// Returns the contents of the row in IEnumberable format.
        /// </summary>
        public IEnumerable<ReportTableCell> Cells { get {return m_cells;} }
    }

    /// <summary>
    /// A table to be inserted to a report.
    /// </summary>
    public class ReportTable : IReportSectionItem
    {
        private readonly List<ReportTableCell> m_cells = new List<ReportTableCell>();
        private int m_columnCount;
        private int m_rowCount;

        public int ColumnCount 
        {
            get { return m_columnCount; }
            set
            {
                // The limit checks the sum of the old and new values rather than the new value
                // alone. Example: setting 60 and then 50 throws, even though 50 on its own is
                // under 99.
                if ((m_columnCount + value) > 99)
                {
                    throw new System.ApplicationException("Maximum column count of a table exceeded (" + 99 + ")");
                }
                m_columnCount = value;
            }
        }

        public int RowCount
        {
            get { return m_rowCount; }
            set
            {
                // Same summed check as for columns, with a limit of 999. A table built once in an
                // initializer starts from 0, so only the single value counts there.
                if ((m_rowCount + value) > 999)
                {
                    throw new System.ApplicationException("Maximum row count of a table exceeded (" + 999 + ")");
                }
                m_rowCount = value;
            }
        }

        /// <summary>
        /// A text that will be inserted to the report before the table.
        /// </summary>
        public string Caption { get; set; }
        /// <summary>
        /// True if the first row of the table will be marked as a header row.
        /// </summary>
        public bool HasHeaderRow { get; set; }

        /// <summary>
        /// Table cells can be accessed through this list.
        /// </summary>
        public IEnumerable<ReportTableCell> Cells { get { return m_cells; } }

        /// <summary>
        /// Gives an IEnumerable of all the rows in the table, where each row is a list of cells. 
        /// </summary>
        public IEnumerable<ReportTableRow> Rows
        {
            get
            {
                for (var r = 0; r < RowCount; r++)
                {
                    // Rows are produced lazily over the shared cell list; a row taken before its
                    // cells are appended fills in once those cells exist.
                    yield return new ReportTableRow(r, Cells.Skip(r * ColumnCount).Take(ColumnCount));
                }
            }
        }

        /// <summary>
        /// Adds a cell at the end of the growing table.
        /// </summary>
        /// <param name="newCell"></param>
        public void AppendCell(ReportTableCell newCell)
        {
            // The capacity is RowCount * ColumnCount, so both counts must be set before any cell
            // is added.
            if (m_cells.Count() >= RowCount*ColumnCount)
                throw new System.ApplicationException("AppendCell() called when ReportTable is already full");
            m_cells.Add(newCell);
        }
    }

    /// <summary>
    /// A PDF document to embed at this position in the report.
    /// </summary>
    public class ReportEmbedPdfDocument : IReportSectionItem
    {
        /// <summary>
        /// Absolute path of the pdf document.
        /// </summary>
        public string Path { get; set; }
    }

    /// <summary>
    /// A section of the report. This should have separate page header. Items of a section will be added
    /// after each other.
    /// </summary>
    public class ReportSection
    {
        public ReportSection()
        {
            Items = new List<IReportSectionItem> ();
        }
        public List<IReportSectionItem> Items { get; set; }
        public string Header { get; set; }
    }


    /// <summary>
    /// Report that can be written to a .pdf or a .docx file.
    /// This class defines the structure of the report.
    /// </summary>
    public class ReportDocument
    {
        public ReportDocument()
        {
            Sections = new List<ReportSection>();
        }

        public List<ReportSection> Sections { get; set; }

        /// <summary>
        /// Title of the report document.
        /// This appears mainly in the .pdf file meta data block (visible in file explorer)
        /// </summary>
        public string Title { get; set; }
    }
}
