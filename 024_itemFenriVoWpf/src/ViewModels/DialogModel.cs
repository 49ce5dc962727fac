/*
 * Adds a translated Title to the framework's dialog model, plus a non-generic variant that holds a
 * null model.
 */
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels
{
  public abstract class DialogModel<T> : TriniDat.AFW.Wpf.DialogModel<T> where T : class
  {
    public TranslatedString Title { get; protected set; }

    public DialogModel(T model) : base(model) { }
  }

  public class DialogModel : DialogModel<object>
  {
    public DialogModel() : base(null) { }
  }
}
