/*
 * Holds the design-time settings for the print step at the end of a flow. It keeps two
 * DocumentProperties instances: the view edits one, and the other holds the last confirmed copy.
 * Each DocumentProperties turns landscape on at construction if it finds the right line in
 * Resources/Temp/DocumentDetails.txt. Every read of Data fills a SimpleDocumentProperties result
 * from the edited instance. SaveChanges and DiscardChanges copy the open-document flag between the
 * edited and kept instances.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Controls;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using CYNOTEC.TPS.Common.Model.Types;

namespace EndFlowDocumentAP
{
    public class EndFlowDocumentViewModel
    {
        #region Private member for design time data class
        public EndFlowDocumentViewModel() { }
        public class LocalDesignTimeDetails : IDesignTimeDetails
        {
            /// <summary>
            /// Created lazily by View with DocumentLayout as its DataContext, so the view edits the
            /// same instance that Data reads from.
            /// </summary>
            private EndFlowView m_view;
            /// <summary>
            /// DocumentLayout is the working copy bound to the view, and DocumentKeep holds the
            /// open-document flag as of the last SaveChanges so that DiscardChanges can restore it.
            /// </summary>
            internal DocumentProperties DocumentLayout = new DocumentProperties();
            internal DocumentProperties DocumentKeep = new DocumentProperties();
            public class DocumentProperties
            {
                private bool _bOpenDocument;
                public string LogoPath => Path.Combine
                (Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Resources", "OBDAVIA LOGO White.png");
                public bool bOpenDocument
                {
                    get { return _bOpenDocument; }
                    set { _bOpenDocument = value; }
                }

                public bool bLandscape { get; set; }

                public DocumentProperties()
                {
                    string file = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Resources", "Temp", "DocumentDetails.txt");

                    // When the file is missing, bLandscape stays false, which gives portrait.
                    if (File.Exists(file))
                    {
                        foreach (string line in File.ReadLines(file))
                        {
                            // A line must contain both "Layout" and "Landscape" to set the flag,
                            // and nothing in this loop sets it back to false.
                            if (line.Contains("Layout"))
                            {
                                if (line.Contains("Landscape"))
                                {
                                    bLandscape = true;
                                }
                            }
                        }
                    }
                }
            }


            public object Data
            {
                get
                {
                    if (m_data != null) 
                    {
                        // Each read copies the current working values into the same result object,
                        // so callers see edits made in the view without a separate commit.
                        m_data.bOpenDocument = DocumentLayout.bOpenDocument;
                        m_data.bLandscape = DocumentLayout.bLandscape;
                    }
                        
                    return m_data;
                }
                set
                {
                    // The cast throws InvalidCastException for an object of another type, and a
                    // null value returns without any change. Only the open-document flag is taken,
                    // so landscape stays as read from the details file.
                    var incoming = (SimpleDocumentProperties)value;
                    if (incoming == null)  return;
                    DocumentLayout.bOpenDocument = incoming.bOpenDocument;
                }
            }
            public Type[] IncomingType { get; set; }
            public DoseValue.DoseUnit EclipseDoseUnit { get; set; }
            public bool IsContentValid { get { return true; } }
            public UserControl View { get { return m_view ?? (m_view = new EndFlowView {DataContext = DocumentLayout}); } set { m_view = value as EndFlowView; } }
            public Type DataType { get { return typeof(SimpleDocumentProperties); } }
            
            // Data Structure for final result
            private readonly SimpleDocumentProperties m_data = new SimpleDocumentProperties();
            public class SimpleDocumentProperties
            {
                public bool bOpenDocument { get; set; }
                public bool bLandscape { get; set; }

            }

            // OK button
            public void SaveChanges() { DocumentKeep.bOpenDocument = DocumentLayout.bOpenDocument; }

            // Cancel button
            public void DiscardChanges()
            {
                DocumentLayout.bOpenDocument = DocumentKeep.bOpenDocument;
            }
        }
        #endregion

    }
}
