namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning
{
    /// <summary>
    /// One sequence of the course program, from its first position.
    /// </summary>
    public class CourseTree
    {
        public CourseTree(CourseTreeNode root)
        {
            Root = root;
        }

        public CourseTreeNode Root { get; private set; }
    }
}
