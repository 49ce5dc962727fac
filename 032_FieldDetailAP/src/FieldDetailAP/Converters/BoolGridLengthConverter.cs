/*
 * Turns a bound bool into a star-sized grid length, 1* when true and 0* when false, so a row or
 * column either shares the free space or shrinks to nothing; ConvertBack throws.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;


namespace FieldDetailAP.Converters
{
    public class BoolGridLengthConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if ((bool)value)
                return new GridLength(1, GridUnitType.Star);
            else
                return new GridLength(0, GridUnitType.Star);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
