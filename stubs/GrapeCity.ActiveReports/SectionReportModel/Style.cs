// Stands in for ActiveReports' Style (report renderer stand-in): reads and writes the font entries of a style rule's CSS text.
using System;
using System.Globalization;
using System.Linq;
using DDCssLib;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public class Style
    {
        private readonly StyleSheetRule _rule;
        internal Style(StyleSheetRule rule) { _rule = rule; }

        public string Name { get { return _rule.Name; } }
        public string FontName { get { return Get("font-family"); } set { Set("font-family", value); } }
        public float FontSize
        {
            get { float.TryParse(Get("font-size").Replace("pt", ""), NumberStyles.Float, CultureInfo.InvariantCulture, out float s); return s; }
            set { Set("font-size", value.ToString(CultureInfo.InvariantCulture) + "pt"); }
        }
        public bool FontBold { get { return Get("font-weight") == "bold"; } set { Set("font-weight", value ? "bold" : "normal"); } }
        public bool FontItalic { get { return Get("font-style") == "italic"; } set { Set("font-style", value ? "italic" : "normal"); } }

        private string[][] Entries()
        {
            return (_rule.Style ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(e => e.Split(new[] { ':' }, 2).Select(p => p.Trim()).ToArray()).Where(p => p.Length == 2).ToArray();
        }

        private string Get(string key)
        {
            var e = Entries().FirstOrDefault(p => p[0] == key);
            return e == null ? "" : e[1];
        }

        private void Set(string key, string value)
        {
            var rest = Entries().Where(p => p[0] != key).Select(p => p[0] + ": " + p[1]).ToList();
            rest.Add(key + ": " + value);
            _rule.Style = string.Join("; ", rest);
        }
    }
}
