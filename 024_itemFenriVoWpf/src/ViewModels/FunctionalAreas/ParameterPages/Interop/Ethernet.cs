using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Interop
{
    /// <summary>
    /// Parameter page over the Ethernet model; its fields are bound straight to the model.
    /// </summary>
    public class Ethernet : FunctionalPage
    {
        public Ethernet(IServiceInterface service) : base(service.GetEthernet())
        {
            Title = new TranslatedString("Title_Ethernet");
            HelpSearchKey = "Help_Ethernet";
            HelpResource = "InteropEthernetHelp";
        }
    }
}
