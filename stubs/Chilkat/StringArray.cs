// Stands in for Chilkat's StringArray: an ordered list of strings.
using System.Collections.Generic;

namespace Chilkat
{
    public class StringArray
    {
        private readonly List<string> _list = new List<string>();

        public int Count { get { return _list.Count; } }
        public int Length { get { return _list.Count; } }

        /// <summary>
        /// Always adds, even a duplicate; Chilkat's StringArray skips duplicates when Unique is
        /// true.
        /// </summary>
        public bool Append(string value) { _list.Add(value); return true; }
        public string GetString(int index) { return index >= 0 && index < _list.Count ? _list[index] : null; }
        public bool Contains(string value) { return _list.Contains(value); }
        public void Clear() { _list.Clear(); }
    }
}
