namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning
{
    /// <summary>
    /// A course node that stands for several positions edited together; it is shown with its own
    /// template.
    /// </summary>
    public class MultiEditTreeNode : CourseTreeNode
    {
    }
}
