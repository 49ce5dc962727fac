using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Interop
{
    /// <summary>
    /// Parameter page over the CANOpen model; its fields are bound straight to the model.
    /// </summary>
    public class CANOpen : FunctionalPage
    {
        public CANOpen(IServiceInterface service) : base(service.GetCANOpen())
        {
            Title = new TranslatedString("Title_CANOpen");
            HelpSearchKey = "Help_CANOpen";
            HelpResource = "InteropCanOpenHelp";
        }
    }
}
