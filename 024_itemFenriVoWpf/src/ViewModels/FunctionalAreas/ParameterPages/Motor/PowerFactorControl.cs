/*
 * Shows the power factor control parameters and makes the page available only for certain
 * controller types, checking again whenever the product data reports a new controller.
 */
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using item.FenriVo.Wpf.ViewModels;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{

    /// <summary>
    /// ViewModel PowerFactorControl parameters:
    /// Kp_PowerFactor, Ti_PowerFactor, Ke, Kn, PowerFactorMax, LimitIa
    /// </summary>
    public class PowerFactorControl : FunctionalPage
    {
        public new Models.Parameters.Motor.PowerFactorControl Model => (Models.Parameters.Motor.PowerFactorControl)base.Model;

        public PowerFactorControl(IServiceInterface service) : base(service.GetPowerFactorControl())
        {
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_PowerFactorControl");
            HelpSearchKey = "Help_PowerFactorControl";
            HelpResource = "MotorPfcHelp";

            // Availability is not computed here; it is first set when ProductData raises a change
            // for Controller.
            Model.ProductData.PropertyChanged += ControllerTypeChanged;
        }


        private void ControllerTypeChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.ProductData.Controller))
            {
                // With no controller, the null-conditional yields null, which equals neither
                // string, so the page becomes unavailable.
                IsAvailable = Model.ProductData.Controller?.ArsType == "2045" || Model.ProductData.Controller?.ArsType == "2046";
            }
        }
    }
}
