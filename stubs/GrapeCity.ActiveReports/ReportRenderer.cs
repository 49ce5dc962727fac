// Part of the ActiveReports stand-in: walks the sections of a report over its rows and writes the text of each printed section to the document.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using GrapeCity.ActiveReports.SectionReportModel;
using DocPage = GrapeCity.ActiveReports.Document.Section.Page;

namespace GrapeCity.ActiveReports
{
    internal class ReportRenderer
    {
        private const int RowsPerPage = 50;
        private const string TotalPagesMark = "\u0001TP\u0001";
        private readonly SectionReport _report;
        private readonly Dictionary<TextBox, decimal> _sums = new Dictionary<TextBox, decimal>();
        private readonly Dictionary<TextBox, int> _counts = new Dictionary<TextBox, int>();

        internal ReportRenderer(SectionReport report) { _report = report; }

        internal static DataTable TableOf(object source, string member)
        {
            if (source is Data.OleDBDataSource ole) return ole.Fill();
            if (source is DataTable t) return t;
            if (source is DataView v) return v.ToTable();
            if (source is DataSet ds && ds.Tables.Count > 0)
                return string.IsNullOrEmpty(member) ? ds.Tables[0] : ds.Tables[member];
            return null;
        }

        internal void Render(DataTable table)
        {
            var sections = _report.Sections.Cast<Section>().ToList();
            var groupHeaders = sections.OfType<GroupHeader>().ToList();
            var groupFooters = sections.OfType<GroupFooter>().ToList();
            _report.NewPage();
            Print(sections.OfType<ReportHeader>());
            Print(sections.OfType<PageHeader>());

            object[] lastKeys = null;
            int i = 0;
            while (NextRow(table, i))
            {
                object[] keys = groupHeaders.Select(g => FieldValue(g.DataField)).ToArray();
                int changed = lastKeys == null ? 0 : FirstChange(lastKeys, keys);
                if (lastKeys != null)
                    for (int g = keys.Length - 1; g >= changed; g--) Print(FooterOf(groupFooters, g));
                for (int g = changed; g < keys.Length; g++)
                {
                    if (lastKeys != null && g == changed && groupHeaders[g].NewPage != NewPage.None) _report.NewPage();
                    ResetSubTotals(groupHeaders[g].Name);
                    Print(new Section[] { groupHeaders[g] });
                }
                Accumulate(sections);
                Print(sections.OfType<Detail>());
                lastKeys = keys;
                i++;
                if (CurrentPage.Rows.Count >= RowsPerPage)
                {
                    Print(sections.OfType<PageFooter>());
                    _report.NewPage();
                    Print(sections.OfType<PageHeader>());
                }
            }
            if (lastKeys != null)
                for (int g = groupHeaders.Count - 1; g >= 0; g--) Print(FooterOf(groupFooters, g));
            Print(sections.OfType<ReportFooter>());
            Print(sections.OfType<PageFooter>());
            string total = _report.Document.Pages.Count.ToString(CultureInfo.InvariantCulture);
            foreach (DocPage p in _report.Document.Pages)
                foreach (var row in p.Rows)
                    for (int c = 0; c < row.Length; c++) row[c] = row[c].Replace(TotalPagesMark, total);
        }

        // A bound report takes the next row and then lets FetchData see it; an unbound one goes on while FetchData clears EOF.
        private bool NextRow(DataTable table, int i)
        {
            var e = new SectionReport.FetchEventArgs();
            if (table != null)
            {
                if (i >= table.Rows.Count) return false;
                for (int c = 0; c < table.Columns.Count; c++)
                    _report.Fields[table.Columns[c].ColumnName].Value = table.Rows[i][c];
                _report.OnFetchData(e);
                return true;
            }
            e.EOF = true;
            return i < 100000 && _report.OnFetchData(e) && !e.EOF;
        }

        // Footers stand innermost first, so the footer of header g counts from the end.
        private static IEnumerable<Section> FooterOf(List<GroupFooter> footers, int g)
        {
            int i = footers.Count - 1 - g;
            return i >= 0 && i < footers.Count ? new Section[] { footers[i] } : new Section[0];
        }

        private static int FirstChange(object[] a, object[] b)
        {
            for (int i = 0; i < a.Length; i++)
                if (!Equals(a[i], b[i])) return i;
            return a.Length;
        }

        private object FieldValue(string name)
        {
            if (string.IsNullOrEmpty(name) || !_report.Fields.Contains(name)) return null;
            return _report.Fields[name].Value;
        }

        private void ResetSubTotals(string group)
        {
            foreach (var box in _sums.Keys.ToList())
                if (box.SummaryType == SummaryType.SubTotal && (string.IsNullOrEmpty(box.SummaryGroup) || box.SummaryGroup == group))
                { _sums[box] = 0; _counts[box] = 0; }
        }

        private void Accumulate(IEnumerable<Section> sections)
        {
            foreach (var s in sections)
                foreach (var box in s.Controls.OfType<TextBox>())
                {
                    if (box.SummaryType != SummaryType.SubTotal && box.SummaryType != SummaryType.GrandTotal && box.SummaryType != SummaryType.PageTotal) continue;
                    object v = FieldValue(box.DataField);
                    _sums.TryGetValue(box, out decimal sum);
                    _counts.TryGetValue(box, out int count);
                    if (v != null && v != DBNull.Value)
                    {
                        count++;
                        if (decimal.TryParse(Convert.ToString(v, CultureInfo.CurrentCulture), NumberStyles.Any, CultureInfo.CurrentCulture, out decimal d)) sum += d;
                    }
                    _sums[box] = sum; _counts[box] = count;
                }
        }

        private void Print(IEnumerable<Section> sections)
        {
            foreach (var s in sections.ToList())
            {
                foreach (ARControl c in s.Controls)
                {
                    if (c is TextBox box) box.Value = BoxValue(box);
                    else if (c is ReportInfo info) info.Text = info.FormatString.Replace("{PageNumber}", _report.PageNumber.ToString(CultureInfo.InvariantCulture)).Replace("{PageCount}", TotalPagesMark);
                    else if (c is TextControl t && !string.IsNullOrEmpty(t.DataField)) t.Text = Convert.ToString(FieldValue(t.DataField));
                }
                s.OnFormat();
                if (!s.Visible) continue;
                s.OnBeforePrint();
                var cells = new List<string>();
                foreach (ARControl c in s.Controls.Cast<ARControl>().Where(x => x.Visible).OrderBy(x => x.Top).ThenBy(x => x.Left))
                {
                    if (c is TextControl t) cells.Add(t.Text ?? "");
                    else if (c is SubReport sub && sub.Report != null)
                    {
                        sub.Report.ParentReport = _report;
                        sub.Report.Run();
                        foreach (DocPage p in sub.Report.Document.Pages)
                            foreach (var row in p.Rows) CurrentPage.Rows.Add(row);
                    }
                }
                if (cells.Count > 0) CurrentPage.Rows.Add(cells.ToArray());
                s.OnAfterPrint();
            }
        }

        private DocPage CurrentPage { get { return _report.Document.Pages[_report.Document.Pages.Count - 1]; } }

        private object BoxValue(TextBox box)
        {
            switch (box.SummaryType)
            {
                case SummaryType.PageCount:
                    return box.SummaryRunning == SummaryRunning.None ? (object)TotalPagesMark : _report.PageNumber;
                case SummaryType.SubTotal:
                case SummaryType.GrandTotal:
                case SummaryType.PageTotal:
                    _sums.TryGetValue(box, out decimal sum);
                    _counts.TryGetValue(box, out int count);
                    if (box.SummaryFunc == SummaryFunc.Count) return count;
                    if (box.SummaryFunc == SummaryFunc.Avg) return count == 0 ? 0 : sum / count;
                    return sum;
                default:
                    return string.IsNullOrEmpty(box.DataField) ? box.Value : FieldValue(box.DataField);
            }
        }
    }
}
