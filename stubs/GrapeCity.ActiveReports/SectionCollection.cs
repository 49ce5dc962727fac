// Stands in for ActiveReports' SectionCollection (report renderer stand-in): the bands of a report in print order.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using GrapeCity.ActiveReports.Document.Section;
using GrapeCity.ActiveReports.SectionReportModel;

namespace GrapeCity.ActiveReports
{
    public class SectionCollection : IEnumerable
    {
        private readonly List<Section> _list = new List<Section>();
        public int Count { get { return _list.Count; } }
        public Section this[int index] { get { return _list[index]; } }
        public Section this[string name] { get { return _list.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)); } }
        public void Add(Section section) { _list.Add(section); }
        public void Remove(Section section) { _list.Remove(section); }

        public Section Add(SectionType type, string name)
        {
            Section s;
            switch (type)
            {
                case SectionType.ReportHeader: s = new ReportHeader(); break;
                case SectionType.ReportFooter: s = new ReportFooter(); break;
                case SectionType.PageHeader: s = new PageHeader(); break;
                case SectionType.PageFooter: s = new PageFooter(); break;
                case SectionType.GroupHeader: s = new GroupHeader(); break;
                case SectionType.GroupFooter: s = new GroupFooter(); break;
                default: s = new Detail(); break;
            }
            s.Name = name;
            _list.Add(s);
            return s;
        }

        /// <summary>Adds a header/footer pair innermost, next to the detail section.</summary>
        public void InsertGroupHF(string headerName, string footerName)
        {
            var gh = new GroupHeader { Name = headerName };
            var gf = new GroupFooter { Name = footerName };
            int detail = _list.FindIndex(s => s is Detail);
            if (detail < 0) { _list.Add(gh); _list.Add(gf); return; }
            _list.Insert(detail, gh);
            _list.Insert(detail + 2, gf);
        }
        public IEnumerator GetEnumerator() { return _list.ToList().GetEnumerator(); }
    }
}
