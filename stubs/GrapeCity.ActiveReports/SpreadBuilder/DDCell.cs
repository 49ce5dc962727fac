// Stands in for SpreadBuilder's DDCell (spreadsheet writer): value, number format, font and merge of one cell.
using System;
using System.Globalization;
using System.Xml;
using GrapeCity.SpreadBuilder.Style;

namespace GrapeCity.SpreadBuilder.Cells
{
    public class DDCell
    {
        internal DDCell(int row, int column) { Row = row; Column = column; }

        internal int Row { get; }
        internal int Column { get; }
        public object Value { get; private set; }
        public string NumberFormat { get; set; } = "";
        public double FontSize { get; set; }
        public bool FontBold { get; set; }
        public bool FontItalic { get; set; }
        public HorzAlignments Alignment { get; set; }
        public System.Drawing.Color FillColor { get; set; } = System.Drawing.Color.Empty;
        public System.Drawing.Color ForeColor { get; set; } = System.Drawing.Color.Empty;
        public BorderLineStyle BorderBottomStyle { get; set; }
        public int MergeRows { get; private set; }
        public int MergeColumns { get; private set; }

        public void SetValue(object value) { Value = value; }

        public void Merge(short rows, short columns) { MergeRows = rows; MergeColumns = columns; }

        private string StyleId { get { return "r" + Row + "c" + Column; } }

        internal void WriteStyle(XmlWriter w, string ss)
        {
            w.WriteStartElement("Style", ss);
            w.WriteAttributeString("ID", ss, StyleId);
            if (Alignment != HorzAlignments.General)
            {
                w.WriteStartElement("Alignment", ss);
                w.WriteAttributeString("Horizontal", ss, Alignment.ToString());
                w.WriteEndElement();
            }
            // Every border style other than None is written as the same continuous bottom line, so
            // Thin, Medium, Thick, Double, Dotted and Dashed all look alike in this stub.
            // SpreadBuilder draws the style that was chosen.
            if (BorderBottomStyle != BorderLineStyle.None)
            {
                w.WriteStartElement("Borders", ss);
                w.WriteStartElement("Border", ss);
                w.WriteAttributeString("Position", ss, "Bottom");
                w.WriteAttributeString("LineStyle", ss, "Continuous");
                w.WriteEndElement();
                w.WriteEndElement();
            }
            if (!FillColor.IsEmpty)
            {
                w.WriteStartElement("Interior", ss);
                w.WriteAttributeString("Color", ss, System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.FromArgb(FillColor.R, FillColor.G, FillColor.B)));
                w.WriteAttributeString("Pattern", ss, "Solid");
                w.WriteEndElement();
            }
            // Only the color, bold and size go into the font here. FontItalic is kept on the cell
            // but never written, so an italic cell comes out upright in this stub, unlike
            // SpreadBuilder, which applies it.
            w.WriteStartElement("Font", ss);
            if (!ForeColor.IsEmpty) w.WriteAttributeString("Color", ss, System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.FromArgb(ForeColor.R, ForeColor.G, ForeColor.B)));
            if (FontBold) w.WriteAttributeString("Bold", ss, "1");
            if (FontSize > 0) w.WriteAttributeString("Size", ss, FontSize.ToString(CultureInfo.InvariantCulture));
            w.WriteEndElement();
            if (NumberFormat.Length > 0)
            {
                w.WriteStartElement("NumberFormat", ss);
                w.WriteAttributeString("Format", ss, NumberFormat);
                w.WriteEndElement();
            }
            w.WriteEndElement();
        }

        internal void Write(XmlWriter w, string ss)
        {
            w.WriteStartElement("Cell", ss);
            w.WriteAttributeString("Index", ss, (Column + 1).ToString(CultureInfo.InvariantCulture));
            w.WriteAttributeString("StyleID", ss, StyleId);
            // A merge of n cells spans n - 1 more.
            if (MergeColumns > 1) w.WriteAttributeString("MergeAcross", ss, (MergeColumns - 1).ToString(CultureInfo.InvariantCulture));
            if (MergeRows > 1) w.WriteAttributeString("MergeDown", ss, (MergeRows - 1).ToString(CultureInfo.InvariantCulture));
            if (Value != null && Value != DBNull.Value)
            {
                bool number = Value is double || Value is float || Value is decimal || Value is int || Value is long || Value is short;
                w.WriteStartElement("Data", ss);
                w.WriteAttributeString("Type", ss, number ? "Number" : "String");
                w.WriteString(number ? Convert.ToString(Value, CultureInfo.InvariantCulture) : Convert.ToString(Value, CultureInfo.CurrentCulture));
                w.WriteEndElement();
            }
            w.WriteEndElement();
        }
    }
}
