// Stands in for SpreadBuilder's Workbook (spreadsheet writer): Save writes the sheets as SpreadsheetML (Excel 2003 XML).
using System.Globalization;
using System.Linq;
using System.Text;
using System.Xml;

namespace GrapeCity.SpreadBuilder
{
    public class Workbook
    {
        private readonly SheetsCollection _sheets = new SheetsCollection();

        internal const int MaxColumns = 16384;
        public SheetsCollection Sheets { get { return _sheets; } }
        public FileFormat FileFormat { get; set; }

        /// <summary>
        /// SpreadBuilder itself writes a binary Excel 97 (.xls) file for Xls97 and an Office Open
        /// XML (.xlsx) package for OOXML, but this Save never reads FileFormat.
        /// </summary>
        public void Save(string fileName)
        {
            const string ss = "urn:schemas-microsoft-com:office:spreadsheet";
            var settings = new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) };
            using (var w = XmlWriter.Create(fileName, settings))
            {
                w.WriteProcessingInstruction("mso-application", "progid=\"Excel.Sheet\"");
                w.WriteStartElement("Workbook", ss);
                w.WriteAttributeString("xmlns", "ss", null, ss);
                w.WriteStartElement("Styles", ss);
                foreach (var cell in _sheets.All.SelectMany(s => s.CellsInOrder()))
                    cell.WriteStyle(w, ss);
                w.WriteEndElement();
                foreach (DDSheet sheet in _sheets.All)
                {
                    w.WriteStartElement("Worksheet", ss);
                    w.WriteAttributeString("Name", ss, sheet.Name);
                    w.WriteStartElement("Table", ss);
                    foreach (var col in sheet.ColumnWidths())
                    {
                        w.WriteStartElement("Column", ss);
                        w.WriteAttributeString("Index", ss, (col.Key + 1).ToString(CultureInfo.InvariantCulture));
                        // Widths are kept in twips; SpreadsheetML takes points (20 twips each).
                        w.WriteAttributeString("Width", ss, (col.Value / 20.0).ToString(CultureInfo.InvariantCulture));
                        w.WriteEndElement();
                    }
                    foreach (var row in sheet.CellsInOrder().GroupBy(c => c.Row))
                    {
                        w.WriteStartElement("Row", ss);
                        w.WriteAttributeString("Index", ss, (row.Key + 1).ToString(CultureInfo.InvariantCulture));
                        int height = sheet.RowHeight(row.Key);
                        if (height > 0) w.WriteAttributeString("Height", ss, (height / 20.0).ToString(CultureInfo.InvariantCulture));
                        foreach (var cell in row) cell.Write(w, ss);
                        w.WriteEndElement();
                    }
                    w.WriteEndElement();
                    w.WriteEndElement();
                }
                w.WriteEndElement();
            }
        }
    }
}
