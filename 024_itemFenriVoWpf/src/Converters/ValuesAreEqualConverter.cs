/*
 * Tells a multi-binding whether all of its bound values are the same by returning true or false;
 * converting back is not supported.
 */
using System;
using System.Windows.Data;
using System.Windows.Markup;

namespace item.FenriVo.Wpf.Converters
{
    public class ValuesAreEqualConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (values != null)
            {
                // Distinct uses default equality, so boxed 3 and 3 count as one value. An empty
                // array gives a count of 0 and returns false, while a single value returns true.
                var distinctValues = System.Linq.Enumerable.Distinct(values);
                int count = System.Linq.Enumerable.Count(distinctValues);
                if (count == 1)
                {
                    return true;
                }
            }
            return false;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
