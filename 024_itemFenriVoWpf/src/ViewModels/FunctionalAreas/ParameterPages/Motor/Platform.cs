using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// Parameter page over the Platform model; its fields are bound straight to the model.
    /// </summary>
    public class Platform : FunctionalPage
    {
        public Platform(IServiceInterface service) : base(service.GetPlatform())
        {
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_Platform");
            HelpSearchKey = "Help_Platform";
            HelpResource = "MotorPlatformHelp";
        }
    }
}
