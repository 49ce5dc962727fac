/*
 * Turns a bound value holding either a single int or a List<int> into one int for display;
 * converting back is not supported.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using System.Windows.Markup;

namespace item.FenriVo.Wpf.Converters
{
    public class PlainProductNumberConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value?.GetType() == typeof(int))
            {
                return (int)value;
            }
            // Only an exact List<int> matches, so a subclass falls through to 0. An empty list
            // also gives 0 through FirstOrDefault.
            if (value?.GetType() == typeof(List<int>))
            {
                return ((List<int>)value).FirstOrDefault();
            }
            return 0;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
