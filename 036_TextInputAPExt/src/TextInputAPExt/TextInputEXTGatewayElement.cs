/*
 * Defines a visual-script element that adds user-formatted text to a report. DesignTimeDetails
 * lazily creates a TextInputDesignTimeDetails that holds the editor state. At run time Execute
 * reads that object's Data snapshot, combines it with the host's script context in a
 * MessageViewModel, and returns one MessageView wrapped in a document block. The element declares
 * no runtime console, no database modifications and no allowed options, but requires a detailed
 * view.
 */
using System.Collections.Generic;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.API;
using System.ComponentModel;
using System.Windows;
using System.Collections;
using StructureDetailAP.Views;
using StructureDetailAP.ViewModels;
using static TextInputAPExt.ViewModel.TextInputDesignViewModel;

namespace TextInputAPExt
{
    public class TextInputEXTGatewayElement : VisualScriptElement
    {
        private IVisualScriptElementRuntimeHost _host;
        private IDictionary<string, string> m_options = new Dictionary<string, string>();

        /// <summary>
        /// Only this constructor sets the category and description; the host-taking constructor
        /// sets only the host.
        /// </summary>
        public TextInputEXTGatewayElement()
        {

            this.CategorizationTag = "GS Flow Reporting";

            Description = new ElementDescription
            {
                Inputs = "None",
                Output = "Formatted Text to add to report",
                ElementFunction = "Add customized text to report"
            };

        }

        /// <summary>
        /// Execute reads the script context from this host.
        /// </summary>
        public TextInputEXTGatewayElement(IVisualScriptElementRuntimeHost host)
        {
            _host = host;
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

        public override bool RequiresDetailedView => true;

        [ActionPackExecuteMethodAttribute]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public IEnumerable<System.Windows.Documents.BlockUIContainer> Execute()
        {
            ScriptContext context = _host.Context;

            var blockContainerList = new List <System.Windows.Documents.BlockUIContainer>();




            // Reads the backing property rather than DesignTimeDetails, so the details must
            // already exist, either from the lazy getter or from the setter. Reading Data copies
            // the editor's current state into the record.
            var data = (m_designTimeDetails as TextInputDesignTimeDetails).Data as TextInputDetails;

            blockContainerList.Add(new System.Windows.Documents.BlockUIContainer(new MessageView { DataContext = new MessageViewModel(context, data) }));

            return blockContainerList;

        }

        public override string DisplayName
        {
            get
            {
                return "Text Input Ext";
            }
        }

        public override void SetOption(string key, string value)
        {
            // Dictionary.Add throws when the same key is set twice.
            m_options.Add(key, value);
        }

        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get
            {
                // An empty array, so the element offers no options.
                return new KeyValuePair<string, IEnumerable<string>>[] { };
            }
        }

        public IDesignTimeDetails m_designTimeDetails { get; set; }
        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                if (m_designTimeDetails == null)
                    m_designTimeDetails = new TextInputDesignTimeDetails();

                return m_designTimeDetails;
            }
        }

        
   
   





    }
}
