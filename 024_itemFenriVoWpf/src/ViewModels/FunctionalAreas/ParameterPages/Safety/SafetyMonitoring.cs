using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Safety
{
    /// <summary>
    /// Parameter page over the SafetyMonitoring model; its fields are bound straight to the model.
    /// </summary>
    public class SafetyMonitoring : FunctionalPage
    {
        public SafetyMonitoring(IServiceInterface service) : base(service.GetSafetyMonitoring())
        {
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_SafetyMonitoring");
            HelpSearchKey = "Help_SafetyMonitoring";
            HelpResource = "SafetyMonitoringHelp";
        }
    }
}
