// Stands in for DataDynamics ActiveReports' Document (report renderer stand-in): the pages a run produced.
namespace DataDynamics.ActiveReports.Document
{
    public class Document
    {
        private readonly PagesCollection _pages = new PagesCollection();
        private readonly Printer _printer = new Printer();

        public PagesCollection Pages { get { return _pages; } }
        public Printer Printer { get { return _printer; } }
        public string Name { get; set; } = "";
        public bool CacheToDisk { get; set; }
        public string CacheToDiskLocation { get; set; } = "";
    }
}
