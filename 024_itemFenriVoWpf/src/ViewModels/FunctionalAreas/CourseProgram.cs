using item.FenriVo.Services;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas
{
    /// <summary>
    /// The course program page: the controller's program of positions and their order, the
    /// per-position arrays of the TestDrive model (target, speed, acceleration, deceleration,
    /// jerk-free), bound straight to the model.
    /// </summary>
    public class CourseProgram : FunctionalPage
    {
        public CourseProgram(IServiceInterface service) : base(service.GetTestDrive())
        {
            Title = new TranslatedString("Title_CourseProgram");
            HelpSearchKey = "Help_CourseProgram";
            HelpResource = "CourseProgramHelp";
        }
    }
}
