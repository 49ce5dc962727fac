using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas
{
    /// <summary>
    /// The course program page: the controller's program of positions and their order.
    /// </summary>
    public class CourseProgram : FunctionalPage
    {
        public CourseProgram() : base(null)
        {
            Title = new TranslatedString("Title_CourseProgram");
            HelpSearchKey = "Help_CourseProgram";
            HelpResource = "CourseProgramHelp";
        }
    }
}
