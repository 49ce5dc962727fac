using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Safety
{
    /// <summary>
    /// Parameter page over the SafetyModule model; its fields are bound straight to the model.
    /// </summary>
    public class SafetyModule : FunctionalPage
    {
        public SafetyModule(IServiceInterface service) : base(service.GetSafetyModule())
        {
            Title = new TranslatedString("Title_SafetyModule");
            HelpSearchKey = "Help_SafetyModule";
            HelpResource = "SafetyModuleHelp";
        }
    }
}
