// Stands in for SpreadBuilder's Sheets collection (spreadsheet writer).
using System.Collections.Generic;

namespace GrapeCity.SpreadBuilder
{
    public class SheetsCollection
    {
        private readonly List<DDSheet> _list = new List<DDSheet>();

        internal IEnumerable<DDSheet> All { get { return _list; } }
        public int Count { get { return _list.Count; } }
        public DDSheet this[int index] { get { return _list[index]; } }

        public DDSheet AddNew()
        {
            var sheet = new DDSheet { Name = "Sheet" + (_list.Count + 1) };
            _list.Add(sheet);
            return sheet;
        }
    }
}
