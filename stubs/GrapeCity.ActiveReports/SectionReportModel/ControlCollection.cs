// Stands in for ActiveReports' control collection of a section (report renderer stand-in).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class ControlCollection : IEnumerable
    {
        private readonly List<ARControl> _list = new List<ARControl>();
        private readonly Section _owner;
        internal ControlCollection(Section owner) { _owner = owner; }
        public int Count { get { return _list.Count; } }
        public ARControl this[int index] { get { return _list[index]; } }
        public ARControl this[string name] { get { return _list.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)); } }
        public void Add(ARControl control) { if (control == null) return; control.Parent = _owner; _list.Add(control); }
        public void AddRange(ARControl[] controls) { foreach (var c in controls) Add(c); }
        public void Remove(ARControl control) { _list.Remove(control); }
        public void Clear() { _list.Clear(); }
        internal void Move(ARControl control, bool toFront)
        {
            if (!_list.Remove(control)) return;
            if (toFront) _list.Add(control); else _list.Insert(0, control);
        }
        public IEnumerator GetEnumerator() { return _list.ToList().GetEnumerator(); }
    }
}
