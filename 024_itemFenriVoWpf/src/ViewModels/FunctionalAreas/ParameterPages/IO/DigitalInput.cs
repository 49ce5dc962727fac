using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.IO
{
    /// <summary>
    /// Parameter page over the DigitalInput model; its fields are bound straight to the model.
    /// </summary>
    public class DigitalInput : FunctionalPage
    {
        public DigitalInput(IServiceInterface service) : base(service.GetDigitalInput())
        {
            Title = new TranslatedString("Title_DigitalInput");
            HelpSearchKey = "Help_DigitalInput";
            HelpResource = "IoDigitalInputHelp";
        }
    }
}
