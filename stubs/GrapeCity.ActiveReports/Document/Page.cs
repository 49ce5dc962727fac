// Stands in for ActiveReports' document Page (report renderer stand-in): each row holds the texts of one printed section, left to right.
using System.Collections.Generic;

namespace GrapeCity.ActiveReports.Document.Section
{
    public class Page
    {
        private readonly List<string[]> _rows = new List<string[]>();
        public List<string[]> Rows { get { return _rows; } }
    }
}
