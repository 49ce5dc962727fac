using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// Parameter page over the RegulatorUnlock model; its fields are bound straight to the model.
    /// </summary>
    public class RegulatorUnlock : FunctionalPage
    {
        public RegulatorUnlock(IServiceInterface service) : base(service.GetRegulatorUnlock())
        {
            Title = new TranslatedString("Title_RegulatorUnlock");
            HelpSearchKey = "Help_RegulatorUnlock";
            HelpResource = "MotorRegulatorUnlockHelp";
        }
    }
}
