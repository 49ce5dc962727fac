// Stands in for ActiveReports' FieldCollection (report renderer stand-in): the fields of the current row, added on first use.
using System;
using System.Collections;
using System.Collections.Generic;

namespace GrapeCity.ActiveReports.Data
{
    public class FieldCollection : IEnumerable
    {
        private readonly List<Field> _list = new List<Field>();
        private readonly Dictionary<string, Field> _byName = new Dictionary<string, Field>(StringComparer.OrdinalIgnoreCase);
        public int Count { get { return _list.Count; } }
        public Field this[int index] { get { return _list[index]; } }
        public Field this[string name] { get { return Add(name); } }
        public bool Contains(string name) { return name != null && _byName.ContainsKey(name); }
        public Field Add(string name)
        {
            if (_byName.TryGetValue(name, out Field f)) return f;
            f = new Field(name);
            _list.Add(f);
            _byName[name] = f;
            return f;
        }
        public void Clear() { _list.Clear(); _byName.Clear(); }
        public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
    }
}
