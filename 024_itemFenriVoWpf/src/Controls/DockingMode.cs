namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// The window edge a collapsing sidebar is docked to.
    /// </summary>
    public enum DockingMode
    {
        Left,
        Right
    }
}
