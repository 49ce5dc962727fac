/*
 * Sets up the expert-only page for the braking resistance parameters taken from the service, with
 * its title and help keys.
 */
using item.FenriVo.Models.Parameters.Motor;
using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Motor
{
    /// <summary>
    /// ViewModel BrakingResistance parameters:
    /// R_BRK_EXT, R_BRK_INT
    /// </summary>
    public class BrakingResistance : FunctionalPage
    {
        public BrakingResistance(IServiceInterface service) : base(service.GetBrakingResistance())
        {
            // The page is shown only in expert visibility mode.
            this.VisibilityMode = VisibilityMode.Expert;

            Title = new TranslatedString("Title_BrakingResistance");
            HelpSearchKey = "Help_BrakingResistance";
            HelpResource = "MotorBrakingResistenceHelp";
        }
    }
}
