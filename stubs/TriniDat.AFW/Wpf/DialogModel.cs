// Stands in for TriniDat.AFW.Wpf.DialogModel<T>: a view model shown as a dialog.
namespace TriniDat.AFW.Wpf
{
    public abstract class DialogModel<T> : ViewModel<T> where T : class
    {
        protected DialogModel(T model) : base(model)
        {
        }
    }
}
