/*
 * Defines a wizard page with no model (base receives null); its constructor only sets a translated
 * title and the help keys used for opening a regulator project.
 */
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using item.FenriVo.Wpf.Controls;
using item.FenriVo.Wpf.Properties;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Dashboard;

public class OpenRegulatorProject : WizardPage
{
    /// <summary>
    /// Initializes a new instance of the <see cref="OpenRegulatorProject"/> class.
    /// </summary>
    public OpenRegulatorProject()
        : base(null)
    {
        Title = new TranslatedString("Title_OpenRegulatorProject");
        // The help search key is the connected-dashboard key, not one named after this page.
        HelpSearchKey = "Help_DashboardConnected";
        HelpResource = "DashboardOpenRegulatorHelp";
    }
}
