// Stands in for DataDynamics ActiveReports' SectionCollection (report renderer stand-in): sections in print order.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace DataDynamics.ActiveReports
{
    public class SectionCollection : IEnumerable
    {
        private readonly List<Section> _list = new List<Section>();

        public int Count { get { return _list.Count; } }
        public Section this[int index] { get { return _list[index]; } }
        public Section this[string name] { get { return _list.FirstOrDefault(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)); } }

        public void Add(Section section) { _list.Add(section); }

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

        public void InsertGroupHF() { InsertGroupHF(null, null); }

        /// <summary>Adds a header/footer pair innermost, next to the detail section. Unnamed pairs are GroupHeaderN/GroupFooterN.</summary>
        public void InsertGroupHF(string headerName, string footerName)
        {
            int n = _list.OfType<GroupHeader>().Count() + 1;
            var gh = new GroupHeader { Name = headerName ?? "GroupHeader" + n };
            var gf = new GroupFooter { Name = footerName ?? "GroupFooter" + n };
            int detail = _list.FindIndex(s => s is Detail);
            if (detail < 0) { _list.Add(gh); _list.Add(gf); return; }
            _list.Insert(detail, gh);
            _list.Insert(detail + 2, gf);
        }

        public void Remove(Section section) { _list.Remove(section); }

        public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
    }
}
