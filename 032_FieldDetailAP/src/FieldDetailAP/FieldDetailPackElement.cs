/*
 * Builds a per-plan field report as a list of WPF flow-document blocks: one FieldDisplayView per
 * beam, plus message blocks for each non-setup beam's calculation logs when that option is on. The
 * options live in a design-time details object that the DesignTimeDetails getter creates lazily.
 * Execute reads them back through its Data property, so that getter must have run before Execute.
 * A null plan yields a single error message instead.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Windows.Xps.Packaging;
using System.IO.Packaging;
using Packaging = System.IO.Packaging;
using FieldDetailAP.Views;
using FieldDetailAP.ViewModels;
using StructureDetailAP.ViewModels;
using StructureDetailAP.Views;
using static FieldDetailAP.ViewModels.FieldDetailDesignViewModel;

namespace FieldDetailAP
{
    public class FieldDetailPackElement : VisualScriptElement
    {
        /// <summary>
        /// Sets the palette category and the description for the element; the host-taking overload
        /// below sets neither.
        /// </summary>
        public FieldDetailPackElement()
        {
            this.CategorizationTag = "GS Flow Reporting";

            Description = new ElementDescription
            {
                ElementFunction = "Detailed Field Report",
                Inputs = "PlanSetup",
                Output = "IEnumerable<BlockUIContainer> for Flow Reporting."
            };
        }

        public FieldDetailPackElement(IVisualScriptElementRuntimeHost host)
        {
            
        }

        public override bool RequiresRuntimeConsole => false;

        public override bool RequiresDatabaseModifications => false;

        public override bool RequiresDetailedView => true;

        [MethodImpl(MethodImplOptions.NoInlining)]
        [ActionPackExecuteMethod]
        public IEnumerable<BlockUIContainer> Execute(PlanSetup ps)
        {
            var uiContainers = new List<BlockUIContainer>();

            // Reading Data copies the current option flags into the shared design object. This
            // happens before the plan null check. If the details object is not a
            // FieldDetailDesignTimeDetails, the as-cast yields null.
            var m_data = (FieldDetailDesignViewModel.FieldDetailDesign)(m_designTimeDetails as FieldDetailDesignViewModel.FieldDetailDesignTimeDetails).Data;

            // A null plan returns just one error block (font size 16, indented 20 on the left and
            // top) and no beam output.
            if (ps == null)
            {
                uiContainers.Add(new BlockUIContainer(
                    new MessageView
                    { DataContext = new MessageViewModel($"Cannot print Field Details. Plan is null", 16), Margin = new Thickness(20, 20, 0, 0) }));
                return uiContainers;
            }

            var beams = ps.Beams;

            foreach (var beam in beams)
            {
                // Each beam's display block is added first, so its log messages follow it directly
                // in the list.
                uiContainers.Add(
                    new BlockUIContainer(new FieldDisplayView
                        { DataContext = new FieldDisplayViewModel(m_data, ps, beam, beam.IsSetupField).FieldDetails }
                        ));

                // Setup fields get no log section even when logs are enabled.
                if (m_data.bCalculationLogs && !beam.IsSetupField)
                {
                    string category = string.Empty;
                    foreach (var log in beam.CalculationLogs)
                    {
                        category = log.Category;
                        // Each log starts with a bold size-12 category heading with 10 units of
                        // top margin, then one plain size-12 block per message line; a beam with
                        // two logs of three lines each adds eight blocks.
                        uiContainers.Add(new BlockUIContainer(
                            new MessageView
                            {
                                DataContext = new MessageViewModel(category, 12),
                                FontWeight = FontWeights.Bold,
                                Margin = new Thickness(0, 10, 0, 0)
                            }));

                        foreach (var line in log.MessageLines)
                        {
                            category = line;
                            uiContainers.Add(new BlockUIContainer(
                                new MessageView
                                {
                                    DataContext = new MessageViewModel(category, 12)
                                }));
                        }
                    }
                }
            }

            return uiContainers;
        }

        public override string DisplayName
        {
            get
            {
                return "Fields Detailed";
            }
        }

        private IDesignTimeDetails m_designTimeDetails { get; set; }

        /// <summary>
        /// Created on first read and then reused, so the options edited in the view and the flags
        /// Execute reads live in one instance.
        /// </summary>
        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                if (m_designTimeDetails == null)
                {
                    m_designTimeDetails = new FieldDetailDesignTimeDetails();
                }

                return m_designTimeDetails;
            }
        }
    }
}
