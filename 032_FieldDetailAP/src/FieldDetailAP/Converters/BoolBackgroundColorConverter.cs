/*
 * Maps a bound bool to a background brush: true gives a solid brush parsed from a hex colour
 * string, false gives dark gray. The direct cast throws on null or non-bool input, and ConvertBack
 * throws, so bindings must be one-way.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace FieldDetailAP.Converters
{
    public class BoolBackgroundColorconverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if ((bool)value)
                return (SolidColorBrush)new BrushConverter().ConvertFrom("#1e5288");
            else
                return Brushes.DarkGray;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
