// Stands in for ActiveReports' SectionDocument (report renderer stand-in): the pages a run produced.
namespace GrapeCity.ActiveReports.Document
{
    public class SectionDocument
    {
        private readonly Section.PagesCollection _pages = new Section.PagesCollection();
        private readonly Printer _printer = new Printer();
        public Section.PagesCollection Pages { get { return _pages; } }
        public Printer Printer { get { return _printer; } }
        public string Name { get; set; } = "";
        public bool CacheToDisk { get; set; }
        public string CacheToDiskLocation { get; set; } = "";
    }
}
