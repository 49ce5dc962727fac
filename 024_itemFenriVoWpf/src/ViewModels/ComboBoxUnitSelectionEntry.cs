/*
 * Combo box entry that pairs a translated name and an unsigned value with a unit string.
 */
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels
{
  public class ComboBoxUnitSelectionEntry : ComboBoxEntryUint
  {
    public string Unit { get; private set; }

    public ComboBoxUnitSelectionEntry(TranslatedString name, string unit, uint value)
      : base(name, value)
    {
      Unit = unit;
    }
  }
}
