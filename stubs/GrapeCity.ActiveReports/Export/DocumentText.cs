// Part of the ActiveReports stand-in: the rows of a rendered document, shared by the exports.
using System.Collections.Generic;
using GrapeCity.ActiveReports.Document;
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.Export
{
    internal static class DocumentText
    {
        internal static IEnumerable<string[]> Rows(SectionDocument document)
        {
            foreach (Page page in document.Pages)
                foreach (var row in page.Rows) yield return row;
        }
    }
}
