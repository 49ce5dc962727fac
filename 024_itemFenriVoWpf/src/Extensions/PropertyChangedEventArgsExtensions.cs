using System;
using System.ComponentModel;
using System.Linq.Expressions;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf
{
    public static class PropertyChangedEventArgsExtensions
    {
        /// <summary>
        /// Whether the notification is one of the property the lambda names (its last member).
        /// </summary>
        public static bool PropertyEquals<T>(this PropertyChangedEventArgs e, Expression<Func<T>> property)
        {
            return e.PropertyName == PropertyName.Of(property).Name;
        }
    }
}
