// Stands in for ActiveReports' Section (report renderer stand-in): a band of controls with Format, BeforePrint and AfterPrint events.
using System;
using System.ComponentModel;
using System.Drawing;
using GrapeCity.ActiveReports.Document.Section;

namespace GrapeCity.ActiveReports.SectionReportModel
{
    public abstract class Section : Component
    {
        private readonly ControlCollection _controls;

        protected Section() { _controls = new ControlCollection(this); }

        public event EventHandler Format;
        public event EventHandler BeforePrint;
        public event EventHandler AfterPrint;

        public abstract SectionType Type { get; }
        public string Name { get; set; } = "";
        public object Tag { get; set; }
        public float Height { get; set; }
        public bool CanGrow { get; set; } = true;
        public bool CanShrink { get; set; }
        public bool Visible { get; set; } = true;
        public bool KeepTogether { get; set; }
        public NewPage NewPage { get; set; }
        public bool PrintAtBottom { get; set; }
        public Color BackColor { get; set; }
        public ControlCollection Controls { get { return _controls; } }

        internal void OnFormat() { Format?.Invoke(this, EventArgs.Empty); }
        internal void OnBeforePrint() { BeforePrint?.Invoke(this, EventArgs.Empty); }
        internal void OnAfterPrint() { AfterPrint?.Invoke(this, EventArgs.Empty); }
    }
}
