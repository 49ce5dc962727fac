using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Dashboard;

/// <summary>
/// Carries only title and help keys. It shares its help resource with the welcome page.
/// </summary>
public class Connection : WizardPage
{
    /// <summary>
    /// Initializes a new instance of the <see cref="Connection"/> class.
    /// </summary>
    public Connection()
        : base(null)
    {
        Title = new TranslatedString("Title_Connection");
        HelpSearchKey = "Help_Connection";
        HelpResource = "InitialOperationConnectionHelp";
    }
}
