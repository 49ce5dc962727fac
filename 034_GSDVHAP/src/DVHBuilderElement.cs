/*
 * Exposes a visual-scripting element that turns a plan setup into one flow-document block. When
 * the plan or its dose is missing, that block is an error view bound to a message model. Otherwise
 * it is a DVH view bound to a view model that renders the plot. The error model is a plain holder
 * of message text and font size. Options sent by the host are collected in a dictionary, though
 * the element advertises none as allowed.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Documents;
using CYNOTEC.TPS.Common.Model.API;
using System.CodeDom;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Runtime.CompilerServices;
using System.Windows.Media;
using ScottPlot;
using Color = System.Drawing.Color;
using ScottPlot.Drawing;
using System.Windows.Controls;

namespace GS_DVHAP
{
    /// <summary>
    /// Binding source for ErrorView. Execute fills it with the message text and a font size of 16.
    /// </summary>
    public class ErrorViewModel
    {
        private string _errorMessage;
        private int _fontSize;

        public string ErrorMessage
        {
            get { return _errorMessage; }
            set { _errorMessage = value; }
        }
        public int FontSize
        { get { return _fontSize; }
            set { _fontSize = value; }
        }

        public ErrorViewModel(string errorMessage, int fontSize)
        {
            _errorMessage = errorMessage;
            _fontSize = fontSize;
        }
    }

    public class DVHPackElement : VisualScriptElement
    {
        /// <summary>
        /// Filled only through SetOption and never read within this element.
        /// </summary>
        private IDictionary<string, string> m_options = new Dictionary<string, string>();

        public DVHPackElement()
        {
            Description = new ElementDescription()
            {
                ElementFunction = "Plot DVH with strucures from Eclipse DVH.",
                Inputs = "Plan Setup",
                Output = "IEnumerable<BlockUIContainer> to be added to FlowDocument"
            };
            CategorizationTag = "TELSALIA Flow Reporting";
        }
        /// <summary>
        /// Leaves Description and CategorizationTag unset, unlike the parameterless constructor.
        /// </summary>
        public DVHPackElement(IVisualScriptElementRuntimeHost host)
        {
        }
                                                                                                                                                                            
        public override bool RequiresRuntimeConsole { get { return false; } }
        public override bool RequiresDatabaseModifications { get { return false; } }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [ActionPackExecuteMethod]
        public IEnumerable<BlockUIContainer> Execute(PlanSetup ps)
        {
            // Each of the three branches below adds exactly one block, so the returned list always
            // has one element.
            List<BlockUIContainer> blocks = new List<BlockUIContainer>();

            if (ps == null)
            {
                ErrorViewModel errorViewModel = new ErrorViewModel("Error in Plot DVH: Plan is null", 16);
                ErrorView ev = new ErrorView();
                ev.DataContext = errorViewModel;
                blocks.Add(new BlockUIContainer(ev));
            }
            else if (ps.Dose == null)
            {
                ErrorViewModel errorViewModel = new ErrorViewModel("Error in Plot DVH: Dose is null", 16);
                ErrorView ev = new ErrorView();
                ev.DataContext = errorViewModel;
                blocks.Add(new BlockUIContainer(ev));
            }
            else
            {
                // The view model renders the DVH image inside its constructor, so any failure
                // while plotting surfaces here during Execute.
                GS_DVHViewModel viewModel = new GS_DVHViewModel(ps);
                GS_DVHView gs_DVHView = new GS_DVHView();
                gs_DVHView.DataContext = viewModel;
                blocks.Add(new BlockUIContainer(gs_DVHView));
            }
            return blocks;
        }

        public override string DisplayName { get { return "Plot DVH"; } }

        public override void SetOption(string key, string value)
        {
            // Dictionary.Add throws an ArgumentException if the same key is set twice.
            m_options.Add(key, value);
        }

        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get
            {
                // An empty list, so the host is offered no configurable options.
                return new List<KeyValuePair<string, IEnumerable<string>>>();
            }
        }

    }
}
