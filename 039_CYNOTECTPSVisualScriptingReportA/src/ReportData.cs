using System.Collections.Generic;
using CYNOTEC.TPS.Common.Model.API;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// The data to be collected in this workflow. Including data from different cards
    /// </summary>
    public class ReportData
    {

        /// <summary>
        /// The file list starts empty and is only reachable inside this assembly.
        /// </summary>
        public ReportData(ReportDocument doc, Patient patient, ReportRendering type, string path)
        {
            ReportDocument = doc;
            Patient = patient;
            Rendering = type;
            Path = path;
            FilesToDelete = new List<string>();
        }

        public ReportRendering Rendering { get; private set; }
        public Patient Patient { get; private set; }
        public ReportDocument ReportDocument { get; set; }

        /// <summary>
        /// Path where the report document will be stored.
        /// </summary>
        public string Path { get; private set; }

        /// <summary>
        /// PDF is the only rendering defined.
        /// </summary>
        public enum ReportRendering
        {
            Pdf
        }

        internal ReportEndAction EndAction { get; set; }

        internal object EndActionData { get; set; }

        internal List<string> FilesToDelete { get; private set; }
    }
}
