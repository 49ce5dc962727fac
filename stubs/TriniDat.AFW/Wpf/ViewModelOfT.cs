// Stands in for TriniDat.AFW.Wpf.ViewModel<T>: a view model over a model object.
namespace TriniDat.AFW.Wpf
{
    public abstract class ViewModel<T> : ViewModel
    {
        protected ViewModel(T model)
        {
            Model = model;
        }

        public T Model { get; private set; }
    }
}
