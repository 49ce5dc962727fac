// Stands in for SpreadBuilder's DDSheet (spreadsheet writer): cells, column widths and row heights of one sheet.
using System.Collections.Generic;
using System.Linq;
using GrapeCity.SpreadBuilder.Cells;

namespace GrapeCity.SpreadBuilder
{
    public class DDSheet
    {
        private readonly Dictionary<long, DDCell> _cells = new Dictionary<long, DDCell>();
        private readonly Dictionary<int, DDColumn> _columns = new Dictionary<int, DDColumn>();
        private readonly Dictionary<int, DDRow> _rows = new Dictionary<int, DDRow>();

        public string Name { get; set; } = "";

        public DDCell Cell(int row, int column)
        {
            if (column < 0 || column >= Workbook.MaxColumns) throw new ColumnCountOutOfRangeException();
            long key = ((long)row << 16) + column;
            if (!_cells.TryGetValue(key, out DDCell c)) { c = new DDCell(row, column); _cells[key] = c; }
            return c;
        }

        public DDColumn Columns(int index)
        {
            if (!_columns.TryGetValue(index, out DDColumn c)) { c = new DDColumn(); _columns[index] = c; }
            return c;
        }

        public DDRow Rows(int index)
        {
            if (!_rows.TryGetValue(index, out DDRow r)) { r = new DDRow(); _rows[index] = r; }
            return r;
        }

        internal IEnumerable<DDCell> CellsInOrder() { return _cells.Values.OrderBy(c => c.Row).ThenBy(c => c.Column); }
        internal IEnumerable<KeyValuePair<int, int>> ColumnWidths() { return _columns.OrderBy(c => c.Key).Select(c => new KeyValuePair<int, int>(c.Key, c.Value.Width)); }
        internal int RowHeight(int row) { return _rows.TryGetValue(row, out DDRow r) ? r.Height : 0; }
    }
}
