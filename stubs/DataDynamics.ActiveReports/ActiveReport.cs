// Stands in for DataDynamics ActiveReports' ActiveReport (report renderer): a plain stand-in that runs the sections over the data into a text Document.
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;

namespace DataDynamics.ActiveReports
{
    public class ActiveReport : Component, ISupportInitialize
    {
        private readonly SectionCollection _sections = new SectionCollection();
        private readonly FieldCollection _fields = new FieldCollection();
        private readonly PageSettings _pageSettings = new PageSettings();
        private readonly DDCssLib.StyleSheet _styleSheet = new DDCssLib.StyleSheet();
        private Document.Document _document = new Document.Document();

        public event EventHandler ReportStart;
        public event EventHandler ReportEnd;
        public event EventHandler DataInitialize;
        public event FetchEventHandler FetchData;

        public SectionCollection Sections { get { return _sections; } }
        public FieldCollection Fields { get { return _fields; } }
        public PageSettings PageSettings { get { return _pageSettings; } }
        public DDCssLib.StyleSheet StyleSheet { get { return _styleSheet; } }
        public Document.Document Document { get { return _document; } }
        public float PrintWidth { get; set; } = 6.5f;
        public bool MasterReport { get; set; }
        public object DataSource { get; set; }
        public string DataMember { get; set; }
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
            _document = new Document.Document();
            PageNumber = 1;
            var renderer = new ReportRenderer(this);
            ReportStart?.Invoke(this, EventArgs.Empty);
            DataTable table = ReportRenderer.TableOf(DataSource, DataMember);
            if (table != null)
                foreach (DataColumn col in table.Columns) _fields.Add(col.ColumnName);
            DataInitialize?.Invoke(this, EventArgs.Empty);
            renderer.Render(table, FetchData);
            ReportEnd?.Invoke(this, EventArgs.Empty);
        }

        internal void NewPage()
        {
            PageNumber++;
            _document.Pages.Add(new Document.Page());
        }
    }
}
