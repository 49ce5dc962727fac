using System;
using System.Windows.Data;

namespace item.FenriVo.Wpf.Converters
{
    /// <summary>
    /// Diese Klasse konvertiert einen Typ in eine Zeichenkette.
    /// </summary>
    public class ObjectTypeConverter : IValueConverter
    {
        /// <summary>
        /// Konvertiert einen Typ in eine Zeichenkette.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A null value yields null, not a type.
            return value?.GetType();
        }

        /// <summary>
        /// Die ConvertBack-Methode wird nicht genutzt.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
