using System.Collections.Generic;

using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Documents;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using CTTableAP.ViewModels;
using CTTableAP.Views;
using System.Windows;
using static CTTableAP.ViewModels.CTDesignViewModel;

namespace CTTableAP
{
    public class YourActionPackElement : VisualScriptElement
    {

        public IDesignTimeDetails m_designTimeDetails { get; set; }
        /// <summary>
        /// Built on first read so the element always has design details. Execute reads
        /// m_designTimeDetails directly, so this getter, or the setter, has to run before it.
        /// </summary>
        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                if (m_designTimeDetails == null)
                {
                    m_designTimeDetails = new CTDesignViewModel.CTDesignDetails();
                }

                return m_designTimeDetails;
            }
        }

        private IDictionary<string, string> m_options = new Dictionary<string, string>();

        public YourActionPackElement()
        {
            //sets the description for this ActionPack
            //this is shown in the VS editor in the tooltip and the description view
            Description = new ElementDescription
            {
                ElementFunction = "Create a table of CT data",
                Inputs = "CT Image",
                Output = "IEnumerable<BlockUIContainer> for flow reporting"
            };

            CategorizationTag = "GS Flow Reporting";
        }

        /// <summary>
        /// This overload leaves Description and CategorizationTag unset.
        /// </summary>
        public YourActionPackElement(IVisualScriptElementRuntimeHost host)
        {
        }

        public override bool RequiresRuntimeConsole { get { return false; } }

        //if the ActionPack should trigger the warnings about ActionPacks that modifies the patient database so the user cannot save after execution of this
        public override bool RequiresDatabaseModifications { get { return false; } }

        public override bool RequiresDetailedView { get { return true; } }

        [ActionPackExecuteMethodAttribute]
        [MethodImpl(MethodImplOptions.NoInlining)]
        public IEnumerable<BlockUIContainer> Execute(PlanSetup ps)
        {
            List<BlockUIContainer> blockuil = new List<BlockUIContainer>();
            // Reading Data copies the current row flags from the design view model before the
            // table is built.
            CTDetails ctd = (CTDetails)(this.m_designTimeDetails as CTDesignDetails).Data;

            // ViewModels.CTViewModel is spelled out because the static using also brings the
            // nested CTDesignViewModel.CTViewModel into scope. The table shows the structure set's image.
            blockuil.Add(new BlockUIContainer(new CTView() { DataContext = new ViewModels.CTViewModel(ps.StructureSet.Image,ctd) }) { Margin = new Thickness(0, 20, 0, 0) });
            

            return blockuil;
        }

        public override string DisplayName
        {
            get
            {
                return "CTTable";
            }
        }

        public override void SetOption(string key, string value)
        {
            m_options.Add(key, value);
        }



        public override IEnumerable<KeyValuePair<string, IEnumerable<string>>> AllowedOptions
        {
            get { return new KeyValuePair<string, IEnumerable<string>>[0]; }
        }

    }
}
