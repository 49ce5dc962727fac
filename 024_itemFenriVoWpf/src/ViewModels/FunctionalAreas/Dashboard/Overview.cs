/*
 * Sets up the dashboard's start page with a title and help lookup keys, and passes null to the
 * page base.
 */
using item.FenriVo.Translation;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Dashboard
{

    public class Overview : WizardPage
    {
        public Overview() : base(null)
        {
            Title = new TranslatedString("Title_Dashboard");
            HelpSearchKey = "Help_Dashboard";
            HelpResource = "DashboardOverviewHelp";
        }
    }
}
