using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.IO
{
    /// <summary>
    /// Parameter page over the DigitalOutput model; its fields are bound straight to the model.
    /// </summary>
    public class DigitalOutput : FunctionalPage
    {
        public DigitalOutput(IServiceInterface service) : base(service.GetDigitalOutput())
        {
            Title = new TranslatedString("Title_DigitalOutput");
            HelpSearchKey = "Help_DigitalOutput";
            HelpResource = "IoDigitalOutputHelp";
        }
    }
}
