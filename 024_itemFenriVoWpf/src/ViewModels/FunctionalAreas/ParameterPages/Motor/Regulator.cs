using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// Parameter page over the Regulator model; its fields are bound straight to the model.
    /// </summary>
    public class Regulator : FunctionalPage
    {
        public Regulator(IServiceInterface service) : base(service.GetRegulator())
        {
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_Regulator");
            HelpSearchKey = "Help_Regulator";
            HelpResource = "MotorRegulatorHelp";
        }
    }
}
