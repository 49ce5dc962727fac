/*
 * Defines a visual-script element that takes a FlowDocument and sends it to a printer through the
 * standard WPF print dialog. The element creates its design-time details object lazily on first
 * access to DesignTimeDetails. Execute reads that same object again at run time to get the
 * landscape setting. Execute prints only when the user confirms the dialog, and cancelling returns
 * without output.
 */
using System.Collections.Generic;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Printing;

using CYNOTEC.TPS.Common.Model.Types;

using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace EndFlowDocumentAP
{
    public class EndFlowPackElement:VisualScriptElement
    {

        /// <summary>
        /// Shared between DesignTimeDetails, which creates it, and Execute, which reads its Data.
        /// </summary>
        private EndFlowDocumentViewModel.LocalDesignTimeDetails m_designTimeDetails;
        private readonly IDictionary<string, string> m_options = new Dictionary<string, string>();

        public EndFlowPackElement()
        {
            Description = new ElementDescription
            {
                ElementFunction = "Compile Flow Document and print to PDF",

                Inputs = "FlowDocument",

                Output = "None",
            };

            CategorizationTag = "TELSALIA Flow Reporting";
        }

        public EndFlowPackElement(IVisualScriptElementRuntimeHost host)
        {
            
        }

        #region Overrides of VisualScriptElement

        //Check RequiresRuntimeConsole
        public override bool RequiresRuntimeConsole
        {
            get { return false; }
        }

        // Check RequiresDatabaseModifications
        public override bool RequiresDatabaseModifications
        {
            get { return false; }
        }

        // Check DetailView Exist
        public override bool RequiresDetailedView
        {
            get { return true; }
        }
        #endregion

        [ActionPackExecuteMethod]
        public void Execute(FlowDocument flowDocument)
        {
            // Create an instance of PrintDialog
            PrintDialog printDialog = new PrintDialog();
            
            // Set page orientation as landscape
            bool landscape = ((EndFlowDocumentViewModel.LocalDesignTimeDetails.SimpleDocumentProperties)m_designTimeDetails.Data).bLandscape;
            if (landscape == true) 
                printDialog.PrintTicket.PageOrientation = PageOrientation.Landscape;

            // Create Paginator object for constructing flow document.
            IDocumentPaginatorSource documentPaginator = flowDocument;

            // Use PrintDialog to print flow document.
            bool? result = printDialog.ShowDialog();
            // ShowDialog returns a nullable bool, and only true means the user chose Print, so
            // both false and null skip printing.
            if (result == true)
            {
                // "FlowReport" is the job description shown in the print queue.
                printDialog.PrintDocument(documentPaginator.DocumentPaginator, "FlowReport");
            }            
        }
        #region Overrides of VisualScriptElement

        public override string DisplayName => "End Flow";

        public override void SetOption(string key, string value)
        {
            // Dictionary.Add throws ArgumentException if the same key is set twice.
            m_options.Add(key, value);
        }

        /// <summary>
        /// An empty array, so the element offers no configurable options.
        /// </summary>
        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions =>
            new KeyValuePair<string, IEnumerable<string>>[0];

        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                return m_designTimeDetails ?? (m_designTimeDetails = new EndFlowDocumentViewModel.LocalDesignTimeDetails());
            }
        }

        #endregion
    }
}
