using TriniDat.AFW.Wpf;

using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels
{
  /// <summary>
  /// Simple view model to map name and value of a Combobox
  /// Combobox: Display = binding to Name, SelectedValue = binding to Value
  /// </summary>
  public class ComboBoxEntry<T>
    : ViewModel where T : struct
  {
    /// <summary>
    /// What you see in a dropdown list
    /// </summary>
    public TranslatedString Name { get; }

    /// <summary>
    /// How the selected value is represented in the viewmodel
    /// </summary>
    public T Value { get; }


    /// <summary>
    /// Name and Value are read-only, so an entry never changes after construction.
    /// </summary>
    public ComboBoxEntry(TranslatedString name, T value)
    {
      Name = name;
      Value = value;
    }
  }

  /// <summary>
  /// The closed, non-generic subclasses can be named in XAML, which the generic type cannot.
  /// </summary>
  public class ComboBoxEntryDouble
    : ComboBoxEntry<double>
  {
    public ComboBoxEntryDouble(TranslatedString name, double value)
      : base(name, value)
    {
    }
  }

  /// <summary>
  /// The plain name stands for the int variant; ComboBoxUnitEntry derives from it.
  /// </summary>
  public class ComboBoxEntry : ComboBoxEntry<int>
  {

    public ComboBoxEntry(TranslatedString name, int value)
      : base(name, value)
    {
    }
  }

  public class ComboBoxEntryUint
   : ComboBoxEntry<uint>
  {
    public ComboBoxEntryUint(TranslatedString name, uint value)
     : base(name, value)
    {
    }
  }
}
