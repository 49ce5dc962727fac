// Stands in for DataDynamics ActiveReports' ControlCollection (report renderer stand-in).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace DataDynamics.ActiveReports
{
    public class ControlCollection : IEnumerable
    {
        private readonly List<ARControl> _list = new List<ARControl>();
        private readonly object _owner;

        internal ControlCollection(object owner) { _owner = owner; }

        public int Count { get { return _list.Count; } }
        public ARControl this[int index] { get { return _list[index]; } }
        public ARControl this[string name] { get { return _list.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase)); } }

        public void Add(ARControl control) { if (control == null) return; control.Parent = _owner; _list.Add(control); }
        public void AddRange(ARControl[] controls) { foreach (var c in controls) Add(c); }
        public void Remove(ARControl control) { _list.Remove(control); }
        public void Clear() { _list.Clear(); }

        public IEnumerator GetEnumerator() { return _list.ToList().GetEnumerator(); }
    }
}
