namespace item.FenriVo.Wpf.ViewModels
{
  /// <summary>
  /// In which mode a page shows: Simple outside expert mode, Expert in it, DontCare in both.
  /// </summary>
  public enum VisibilityMode
  {
    DontCare,
    Simple,
    Expert
  }
}
