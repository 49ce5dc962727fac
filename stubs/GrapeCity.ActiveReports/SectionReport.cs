// Stands in for ActiveReports' SectionReport (report renderer): a plain stand-in that runs the sections and their events over the data into a text document.
using System;
using System.ComponentModel;
using System.Drawing;
using GrapeCity.ActiveReports.SectionReportModel;
using GrapeCity.ActiveReports.Data;

namespace GrapeCity.ActiveReports
{
    public class SectionReport : Component, ISupportInitialize
    {
        public class FetchEventArgs : EventArgs
        {
            public bool EOF { get; set; }
        }

        public delegate void FetchEventHandler(object sender, FetchEventArgs eArgs);

        private readonly SectionCollection _sections = new SectionCollection();
        private readonly FieldCollection _fields = new FieldCollection();
        private readonly PageSettings _pageSettings = new PageSettings();
        private readonly StyleSheet _styleSheet = new StyleSheet();
        private global::GrapeCity.ActiveReports.Document.SectionDocument _document = new global::GrapeCity.ActiveReports.Document.SectionDocument();

        public event EventHandler ReportStart;
        public event EventHandler ReportEnd;
        public event EventHandler DataInitialize;
        public event EventHandler PageStart;
        public event EventHandler PageEnd;
        public event FetchEventHandler FetchData;

        public SectionCollection Sections { get { return _sections; } }
        public FieldCollection Fields { get { return _fields; } }
        public PageSettings PageSettings { get { return _pageSettings; } }
        public StyleSheet StyleSheet { get { return _styleSheet; } }
        public global::GrapeCity.ActiveReports.Document.SectionDocument Document { get { return _document; } }
        /// <summary>The report that holds this one as a subreport.</summary>
        public SectionReport ParentReport { get; internal set; }
        public string Name { get; set; } = "";
        public float PrintWidth { get; set; } = 6.5f;
        public bool MasterReport { get; set; }
        public bool ShowParameterUI { get; set; } = true;
        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public object UserData { get; set; }
        public string ScriptLanguage { get; set; } = "VB.NET";
        public int PageNumber { get; private set; }
        public Image Watermark { get; set; }
        public PictureAlignment WatermarkAlignment { get; set; }
        public SizeModes WatermarkSizeMode { get; set; }

        public void BeginInit() { }
        public void EndInit() { }

        public void Run() { Run(false); }

        /// <summary>Formats every section in order over the rows of DataSource and keeps the text of each printed section as a row of the document.</summary>
        public void Run(bool syncDocument)
        {
            // The syncDocument argument is ignored in this stub, and the whole report always
            // renders before Run returns. In ActiveReports the flag changes how the document is
            // filled while the run goes on.
            _document = new global::GrapeCity.ActiveReports.Document.SectionDocument();
            PageNumber = 0;
            ReportStart?.Invoke(this, EventArgs.Empty);
            var table = ReportRenderer.TableOf(DataSource, DataMember);
            if (table != null)
                foreach (System.Data.DataColumn col in table.Columns) _fields.Add(col.ColumnName);
            DataInitialize?.Invoke(this, EventArgs.Empty);
            new ReportRenderer(this).Render(table);
            PageEnd?.Invoke(this, EventArgs.Empty);
            ReportEnd?.Invoke(this, EventArgs.Empty);
        }

        internal bool OnFetchData(FetchEventArgs e)
        {
            if (FetchData == null) return false;
            FetchData(this, e);
            return true;
        }

        internal void NewPage()
        {
            if (PageNumber > 0) PageEnd?.Invoke(this, EventArgs.Empty);
            PageNumber++;
            _document.Pages.Add(new global::GrapeCity.ActiveReports.Document.Section.Page());
            PageStart?.Invoke(this, EventArgs.Empty);
        }
    }
}
