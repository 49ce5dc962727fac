/*
 * Builds the report output of a visual-script element that plots a DVH for a plan and a structure
 * list. Execute returns a list holding exactly one BlockUIContainer. If the plan or its dose is
 * null, that block holds an ErrorView bound to an ErrorViewModel with a message. Otherwise it
 * holds a DVH view bound to a view model that draws the plot image from the plan and structures.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace GS_DVHAP_Ext
{
    public class DVHPackElement_Ext : VisualScriptElement
    {

        private IDictionary<string, string> m_options = new Dictionary<string, string>();

        public DVHPackElement_Ext()
        {
            // Only the parameterless constructor sets the description and category that describe
            // this element.
            Description = new ElementDescription()
            {
                ElementFunction = "Plot DVH with inputted structures.",
                Inputs = "Plan Setup or Plan Sum, Structures List",
                Output = "IEnumerable<BlockUIContainer> to be added to FlowDocument"
            };
            base.CategorizationTag = "TELSALIA Flow Reporting";
        }

        public DVHPackElement_Ext(IVisualScriptElementRuntimeHost host)
        {

        }

        public override bool RequiresRuntimeConsole
        {
            get
            {
                return false;
            }
        }

        public override bool RequiresDatabaseModifications
        {
            get
            {
                return false;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [ActionPackExecuteMethod]
        public IEnumerable<BlockUIContainer> Execute(PlanningItem ps, IEnumerable<Structure> structures)
        {
            var blockList = new List<BlockUIContainer>();
            // Check if input plan setup is null  
            if (ps == null)
            {
                // The second argument is the font size of the error text, 16 here.
                var viewModel = new ErrorViewModel(
                    "Error in Plot DVH: Plan is null", 16);
                var errorView = new ErrorView()
                {
                    DataContext = viewModel
                };
                blockList.Add(new BlockUIContainer(errorView));
                // Returning here keeps the DVH view model from being built with a null plan, since
                // it reads the plan's dose and DVH data.
                return blockList;
            }

            // check if plan dose was found  
            if (ps.Dose == null)
            {
                var viewModel = new ErrorViewModel(
                    "Error in Plot DVH: Dose is null", 16);
                var errorView = new ErrorView()
                {
                    DataContext = viewModel
                };
                blockList.Add(new BlockUIContainer(errorView));
                // A plan with no dose has no DVH curves to draw, so this error block takes the
                // place of the plot.
                return blockList;
            }

            // Create and return to a block list that contains a FlowDocument image
            var plotViewModel = new GS_DVHViewModel_Ext(ps, structures);
            // The view model has already drawn the plot image in its constructor, so binding it
            // here only displays the result.
            var graphView = new GS_DVHView_Ext()
            {
                DataContext = plotViewModel
            };
            blockList.Add(new BlockUIContainer(graphView));
            return blockList;
        }

        public override string DisplayName { get { return "Plot DVH Extended"; } }

        public override void SetOption(string key, string value)
        {
            // Dictionary.Add throws ArgumentException if the same key is set twice.
            m_options.Add(key, value);
        }

        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get
            {
                // An empty array means the element offers no configurable options.
                return new KeyValuePair<string, IEnumerable<string>>[0];
            }
        }
    }
}
