using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels
{
  /// <summary>
  /// Integer combo entry that also carries a display unit and the scale that converts values into
  /// it.
  /// </summary>
  public class ComboBoxUnitEntry : ComboBoxEntry
  {
    /// <summary>
    /// Units of display
    /// </summary>
    public double Unit { get; private set; }

    /// <summary>
    /// Scale for unit, which converts values to the Unit
    /// </summary>
    public double Scale { get; private set; }

    public ComboBoxUnitEntry(TranslatedString name, int value, double unit, double scale)
      : base(name, value)
    {
      Unit = unit;
      Scale = scale;
    }
  }
}
