using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning
{
    /// <summary>
    /// Parameter page over the TestDrive model; its fields are bound straight to the model.
    /// </summary>
    public class TestDrive : FunctionalPage
    {
        public TestDrive(IServiceInterface service) : base(service.GetTestDrive())
        {
            Title = new TranslatedString("Title_TestDrive");
            HelpSearchKey = "Help_TestDrive";
            HelpResource = "PositioningTestDriveHelp";
        }
    }
}
