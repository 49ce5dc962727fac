namespace item.FenriVo.Wpf.ViewModels
{
    /// <summary>
    /// An area of the sidebar (actual values, monitors, oscilloscope) that can be docked or shown
    /// in a window of its own.
    /// </summary>
    public abstract class SidebarItem : FunctionalArea
    {
        protected SidebarItem(object model) : base(model) { }
    }
}
