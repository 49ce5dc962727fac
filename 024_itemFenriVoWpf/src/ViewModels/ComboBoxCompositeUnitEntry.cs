/*
 * Holds a combo box entry whose display Name is built as numerator/divisor from two unit strings.
 * Name is rebuilt whenever NumeratorUnit changes, while DivisorUnit and Value stay fixed after
 * construction.
 */
using System.Linq.Expressions;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels
{
  public class ComboBoxCompositeUnitEntry : ViewModel
  {
    private string _name;
    private string _numeratorUnit;

    public string Name
    {
      get => _name;
      private set
      {
        _name = value;
        OnPropertyChanged(() => Name);
      }
    }

    public string NumeratorUnit
    {
      get => _numeratorUnit;
      set
      {
        _numeratorUnit = value;
        OnPropertyChanged(() => NumeratorUnit);
      }
    }

    public string DivisorUnit { get; private set; }

    public uint Value { get; private set; }

    public ComboBoxCompositeUnitEntry(string divisorUnit, uint value)
    {
      DivisorUnit = divisorUnit;
      // This runs after DivisorUnit is set, so the rebuild sees both parts and Name starts as
      // "?/divisor", for example "?/s".
      NumeratorUnit = "?";
      Value = value;
    }

    protected override void OnPropertyChanged(PropertyName property)
    {
      if (property.Equals(() => NumeratorUnit))
      {
        // Example: numerator "mm" and divisor "s" give "mm/s". The Name notification does not
        // match NumeratorUnit, so the rebuild does not repeat.
        Name = string.Join("/", new[] {NumeratorUnit, DivisorUnit});
      }

      base.OnPropertyChanged(property);
    }
  }
}
