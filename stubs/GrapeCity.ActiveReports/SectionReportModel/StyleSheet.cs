// Stands in for ActiveReports' report StyleSheet (report renderer stand-in): named style rules, read back as Style.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using DDCssLib;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class StyleSheet : IEnumerable
    {
        private readonly List<StyleSheetRule> _rules = new List<StyleSheetRule>();
        public int Count { get { return _rules.Count; } }
        public void Add(StyleSheetRule rule) { _rules.Add(rule); }
        public Style this[int index] { get { return new Style(_rules[index]); } }
        public Style this[string name]
        {
            get
            {
                var rule = _rules.FirstOrDefault(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase));
                if (rule == null) { rule = new StyleSheetRule("", name, "Normal"); _rules.Add(rule); }
                return new Style(rule);
            }
        }
        public IEnumerator GetEnumerator() { return _rules.Select(r => new Style(r)).GetEnumerator(); }
    }
}
