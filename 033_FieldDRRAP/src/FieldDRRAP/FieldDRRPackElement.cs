using FieldDRRAP.ViewModels;
using FieldDRRAP.Views;
using StructureDetailAP.Views;
using StructureDetailAP.ViewModels;
using System;
using System.Collections.Generic;
using System.Linq;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Documents;

namespace FieldDRRAP
{
    /// <summary>
    /// This action pack element adds the reference images of the plan's fields to a report.
    /// </summary>
    public class FieldDRRPackElement : VisualScriptElement
    {
        /// <summary>
        /// Filled by SetOption; Add throws if the same key is set twice.
        /// </summary>
        private IDictionary<string, string> m_options = new Dictionary<string, string>();  // empty option dictionary

        private IDesignTimeDetails m_designTimeDetails { get; set; }

        public FieldDRRPackElement()
        {
            // Puts the element in its group in the Visual Scripting palette.
            CategorizationTag = "GS Flow Reporting";

            Description = new ElementDescription()
            {
                ElementFunction = "Print Reference images to Fields",
                Inputs = "Plan Setup",
                Output = "IEnumerable<BlockUIContainer> for flow reporting"
            };
        }

        public FieldDRRPackElement(IVisualScriptElementRuntimeHost host)
        {
        }

        /// <summary>
        /// Whether to show the console when executing the script. Always shows the console in design mode.
        /// </summary>
        public override bool RequiresRuntimeConsole
        {
            get { return false; }
        }

        /// <summary>
        /// Whether database modifications are required. If the script does not save the modifications (calling Save Changes) the changes will be discarded anyway.
        /// </summary>
        public override bool RequiresDatabaseModifications
        {
            get { return false; }
        }

        public override bool RequiresDetailedView
        {
            get { return true; }
        }
        /// <summary>
        /// This is the entry point for the script. The Action Pack element will be 
        /// based upon this method signature. Currently only a method named Execute can 
        /// be used and only a single Action Pack element can be created per assembly.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [ActionPackExecuteMethodAttribute]
        public IEnumerable<BlockUIContainer> Execute(PlanSetup ps)
        {
            // Each block is one report entry; the message blocks below end the run early.
            List<BlockUIContainer> blocks = new List<BlockUIContainer>();

            if (ps == null)
            {
                blocks.Add(new BlockUIContainer(new MessageView() { DataContext = new MessageViewModel("No Plan Provided", 16), Margin = new Thickness(20, 20, 0, 0) }));
                return blocks;
            }

            if (!ps.Beams.Any())
            {
                blocks.Add(new BlockUIContainer(new MessageView() { DataContext = new MessageViewModel("Plan has no beams", 16), Margin = new Thickness(20, 20, 0, 0) }));
                return blocks;
            }

            // The design-time details always come from the DesignTimeDetails getter, so the cast
            // fails only if that field is set some other way.
            var drrDesignData = (m_designTimeDetails as DRRDesignViewModel.DRRDesignTimeDetails).Data as
                  DRRDesignViewModel.DRRDesignData;

            var beams = ps.Beams;
            var nonSetupBeams = beams.Where(b => !b.IsSetupField);
            var setupBeams = beams.Where(b => b.IsSetupField);

            // Treatment fields are skipped when the design data is missing or setup-only output is
            // chosen.
            if (drrDesignData != null && !drrDesignData.bSetupOnly)
            {
                AddDRRToReport(ps, blocks, drrDesignData, nonSetupBeams, false);
            }

            // Setup fields are always added after treatment fields, whatever the options say.
            AddDRRToReport(ps, blocks, drrDesignData, setupBeams, true);

            return blocks;
        }

        /// <summary>
        /// Splits the beams into blocks of at most four, e.g. 10 beams give blocks of 4, 4 and 2.
        /// </summary>
        private static void AddDRRToReport(PlanSetup ps, List<BlockUIContainer> blocks, DRRDesignViewModel.DRRDesignData drrDesignData, IEnumerable<Beam> beams, bool bSetupField)
        {
            if (!beams.Any()) { return; }
            if (beams.Count() <= 4)
            {
                blocks.Add(new BlockUIContainer(new DRRDisplayView() { DataContext = new DRRDisplayViewModel(ps, beams, drrDesignData, bSetupField) }));
            }
            else
            {
                for (var i = 0; i < beams.Count(); i += 4)
                {
                    var tmpBeams = beams.Skip(i);
                    // The last group is left untaken because Skip already leaves only the
                    // remainder.
                    if (beams.Count() > i + 4)
                    {
                        tmpBeams = tmpBeams.Take(4);
                    }
                    blocks.Add(new BlockUIContainer(new DRRDisplayView() { DataContext = new DRRDisplayViewModel(ps, tmpBeams, drrDesignData, bSetupField) }));
                }
            }
        }

        public override string DisplayName
        {
            get { return "DRR"; }
        }

        public override void SetOption(string key, string value)
        {
            m_options.Add(key, value);
        }

        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get { return new KeyValuePair<string, IEnumerable<string>>[0]; }
        }

        /// <summary>
        /// Made on first use so Execute and the design panel share one instance.
        /// </summary>
        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                if (m_designTimeDetails == null)
                {
                    m_designTimeDetails = new DRRDesignViewModel.DRRDesignTimeDetails();
                }
                return m_designTimeDetails;
            }
        }


    }
}
