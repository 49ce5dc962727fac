// Stands in for Aspose.Pdf's PageCollection (PDF renderer stand-in); pages are numbered from 1.
using System.Collections.Generic;

namespace Aspose.Pdf
{
    public class PageCollection
    {
        private readonly List<Page> _pages = new List<Page>();

        internal PageCollection(IEnumerable<Rectangle> sizes) { foreach (var s in sizes) _pages.Add(new Page(s)); }

        public int Count { get { return _pages.Count; } }
        public Page this[int number] { get { return _pages[number - 1]; } }
    }
}
