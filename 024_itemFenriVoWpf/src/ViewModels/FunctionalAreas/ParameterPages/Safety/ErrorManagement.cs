using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Safety
{
    /// <summary>
    /// Parameter page over the ErrorManagement model; its fields are bound straight to the model.
    /// </summary>
    public class ErrorManagement : FunctionalPage
    {
        public ErrorManagement(IServiceInterface service) : base(service.GetErrorManagement())
        {
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_ErrorManagement");
            HelpSearchKey = "Help_ErrorManagement";
            HelpResource = "SafetyErrorManagementHelp";
        }
    }
}
