using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.IO
{
    /// <summary>
    /// ViewModel AnalogInput parameters:
    /// MC_AnalogIn0_in_Int, MC_AnalogIn0_Offset_Int,  MC_AnalogIn0_Gain_Int, MC_Referenz0_Anlg_Int, MC_AnalogIn1_in_Int,
    /// MC_AnalogIn1_Offset_Int,  MC_AnalogIn1_Gain_Int, MC_Referenz1_Anlg_Int, MC_AnalogIn0_Filter_Int,  MC_AnalogIn1_Filter_Int
    /// </summary>
    public class AnalogInput : FunctionalPage
    {
        /// <summary>
        /// This page has no logic of its own. Its fields are bound straight to the model from
        /// GetAnalogInput, and the help key and resource names must match the help entries exactly.
        /// </summary>
        public AnalogInput(IServiceInterface service) : base(service.GetAnalogInput())
        {
            Title = new TranslatedString("Title_AnalogInput");
            HelpSearchKey = "Help_AnalogInput";
            HelpResource = "IoAnalogInputHelp";
        }
    }
}
