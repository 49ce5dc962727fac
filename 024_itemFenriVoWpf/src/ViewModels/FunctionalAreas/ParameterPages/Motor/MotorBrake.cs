using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// Parameter page over the MotorBrake model; its fields are bound straight to the model.
    /// </summary>
    public class MotorBrake : FunctionalPage
    {
        public MotorBrake(IServiceInterface service) : base(service.GetMotorBrake())
        {
            Title = new TranslatedString("Title_MotorBrake");
            HelpSearchKey = "Help_MotorBrake";
            HelpResource = "MotorBrakeHelp";
        }
    }
}
