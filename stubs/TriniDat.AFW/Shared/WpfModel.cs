// Stands in for TriniDat.AFW.Shared.WpfModel: a model that tells bindings of its property changes.
using System;
using System.ComponentModel;
using System.Linq.Expressions;

namespace TriniDat.AFW.Shared
{
    public abstract class WpfModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged<T>(Expression<Func<T>> property)
        {
            OnPropertyChanged(PropertyName.Of(property));
        }

        protected virtual void OnPropertyChanged(PropertyName property)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(property.Name));
        }
    }
}
