using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Safety
{
    /// <summary>
    /// Parameter page over the SafetyParameters model; its fields are bound straight to the model.
    /// </summary>
    public class SafetyParameters : FunctionalPage
    {
        public SafetyParameters(IServiceInterface service) : base(service.GetSafetyParameters())
        {
            Title = new TranslatedString("Title_SafetyParameters");
            HelpSearchKey = "Help_SafetyParameters";
            HelpResource = "SafetyParametersHelp";
        }
    }
}
