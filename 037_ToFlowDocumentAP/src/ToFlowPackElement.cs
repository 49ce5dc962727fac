/*
 * A visual scripting element that wraps a sequence of blocks in one Section and appends it to a
 * given FlowDocument, optionally starting that section on a new page. The page-break choice comes
 * from design-time details that are created on first access of DesignTimeDetails. Execute reads
 * them through the private backing property, so DesignTimeDetails must have been read before
 * Execute runs, or the read hits null.
 */
using System.Collections.Generic;
using System.Windows.Documents;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace ToFlowDocumentAP
{
    public class ToFlowPackElement : VisualScriptElement
    {
        private IDictionary<string, string> m_options = new Dictionary<string, string>();
        public ToFlowPackElement()
        {
            base.Description = new ElementDescription()
            {
                ElementFunction = "Add Item to current FlowDocument",
                Inputs = "Current working FlowDocument and List<BlockUIContainer> to add to FlowDocument",
                Output = "FlowDocument"
            };

            this.CategorizationTag = "GS Flow Reporting";
        }

        /// <summary>
        /// This constructor ignores the host and leaves Description and CategorizationTag unset.
        /// </summary>
        public ToFlowPackElement(IVisualScriptElementRuntimeHost host) { }


        public override bool RequiresRuntimeConsole { get { return false; } }
        public override bool RequiresDatabaseModifications { get { return false; } }
        public override bool RequiresDetailedView { get { return true; } }

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        [ActionPackExecuteMethodAttribute]
        public FlowDocument Execute(FlowDocument flowDocument, IEnumerable<BlockUIContainer> blocks)
        {
            Section section = new Section();

            // The Data getter recomputes the flag from the current selection, so the choice in
            // effect at run time is used.
            if (((ToFlowDocumentModel.ToFlowDocumentDetails)m_designTimeDetails.Data).bBreakPageOption)
            {
                section.BreakPageBefore = true;
            }

            // Blocks keep their input order; an empty sequence still adds an empty section, with
            // its page break if one is set.
            foreach (BlockUIContainer block in blocks)
            {
                section.Blocks.Add(block);
            }

            // The document is changed in place and also returned, so the next element receives the
            // same instance.
            flowDocument.Blocks.Add(section);

            return flowDocument;
        }

        public override string DisplayName
        {
            get { return "Flow"; }
        }


        public override void SetOption(string key, string value)
        {
            // Dictionary.Add throws ArgumentException if the same key is set twice.
            m_options.Add(key, value);
        }

        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get
            {
                // No options are offered, so callers get an empty list.
                return new KeyValuePair<string, IEnumerable<string>>[] { };
            }

        }

        private IDesignTimeDetails m_designTimeDetails { get; set; }
        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                // Created once and then reused, so selections edited in the view persist across
                // later accesses.
                if (m_designTimeDetails == null)
                {
                    m_designTimeDetails = new ToFlowDocumentModel.ToFlowDocumentDesignDetails();
                }
                return m_designTimeDetails;
            }
        }
    }
}
