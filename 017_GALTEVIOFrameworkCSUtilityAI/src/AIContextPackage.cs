using System;
using System.Collections.Generic;
using System.Text;

namespace GALTEVIO.FrameworkCS.Utility.AI
{
    /// <summary>
    /// The retrieved context for one question: the parsed intent and the labelled sections in
    /// retrieval order, turned into the synthesis prompt by BuildPrompt.
    /// </summary>
    public class AIContextPackage
    {
        public AIQueryIntent Intent { get; set; }

        public List<AIContextSection> Sections { get; private set; }

        public AIContextPackage()
        {
            Sections = new List<AIContextSection>();
        }

        /// <summary>True when at least one section holds retrieved text.</summary>
        public bool HasContext
        {
            get { return Sections.Exists(s => s.HasContent); }
        }

        public bool HasBillingEvidence
        {
            get { return HasEvidence("bill_actuals", "bill_fixed_fee"); }
        }

        public bool HasPurchaseOrdersEvidence
        {
            get { return HasEvidence("purchase_orders"); }
        }

        public bool HasInsertionOrdersEvidence
        {
            get { return HasEvidence("insertion_orders"); }
        }

        public bool HasBroadcastOrdersEvidence
        {
            get { return HasEvidence("broadcast_orders"); }
        }

        public bool HasProcurementEvidence
        {
            get { return HasPurchaseOrdersEvidence || HasInsertionOrdersEvidence || HasBroadcastOrdersEvidence; }
        }

        public bool HasProjectBurnEvidence
        {
            get { return HasEvidence("project_burn"); }
        }

        /// <summary>
        /// Instructions, then one "## Label" block per section with content (empty sections are
        /// left out), then the question. Where the question asks for billing, procurement or burn
        /// figures and none were retrieved, the prompt says so, so the model does not invent them.
        /// </summary>
        public string BuildPrompt(string question)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("You are a project assistant. Answer the question using only the project data below.");
            sb.AppendLine("Write plain paragraphs; do not use tables or SQL.");
            sb.AppendLine("Use only figures that appear in the data; never estimate or invent numbers.");
            sb.AppendLine("If the data does not answer the question, say what is missing.");

            if (Intent != null && Intent.NeedsBudgetDetail && !HasBillingEvidence)
                sb.AppendLine("No billing records were retrieved for this question.");
            if (Intent != null && Intent.NeedsProcurementDetail && !HasProcurementEvidence)
                sb.AppendLine("No purchase, insertion or broadcast orders were retrieved for this question.");
            if (Intent != null && Intent.NeedsBurnDetail && !HasProjectBurnEvidence)
                sb.AppendLine("No project burn data was retrieved for this question.");

            foreach (AIContextSection section in Sections)
            {
                if (!section.HasContent) continue;
                sb.AppendLine();
                sb.AppendLine("## " + section.Label);
                sb.AppendLine(section.Content.Trim());
            }

            sb.AppendLine();
            sb.AppendLine("## Question");
            sb.AppendLine(question ?? "");
            return sb.ToString();
        }

        private bool HasEvidence(params string[] docTypes)
        {
            foreach (AIContextSection section in Sections)
            {
                if (section.HasContent && Array.IndexOf(docTypes, section.DocType) >= 0) return true;
            }
            return false;
        }
    }
}
