// Stands in for ActiveReports' PagesCollection (report renderer stand-in).
using System.Collections;
using System.Collections.Generic;

namespace GrapeCity.ActiveReports.Document.Section
{
    public class PagesCollection : IEnumerable
    {
        private readonly List<Page> _list = new List<Page>();
        public int Count { get { return _list.Count; } }
        public Page this[int index] { get { return _list[index]; } }
        public void Add(Page page) { _list.Add(page); }
        public void AddRange(PagesCollection pages) { _list.AddRange(pages._list); }
        public void Clear() { _list.Clear(); }
        public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
    }
}
