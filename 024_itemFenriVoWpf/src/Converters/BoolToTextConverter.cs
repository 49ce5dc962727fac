using System;
using System.Windows.Data;
using System.Windows.Markup;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.Converters
{
    /// <summary>
    /// Der BoolToTextConverter konvertiert einen bool Wert in einen Text, der zwischen "Ja" und "Nein" wechselt.
    /// </summary>
    public class BoolToTextConverter : IValueConverter
    {
        /// <summary>
        /// Konvertiert das Schalterklick ein in einen Text der anzeigt ob der Schalter an ist "Ja" oder aus "Nein".
        /// </summary>
        /// <param name="value">Wert der konvertiert wird.</param>
        /// <param name="targetType">Typ.</param>
        /// <param name="parameter">irrelevant.</param>
        /// <param name="culture">irrelevant.</param>
        /// <returns>Gibt <see cref="System.Windows.DependencyProperty.UnsetValue" /> zurück, sollte value ein falscher Typ sein.</returns>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null and every non-bool value give UnsetValue, so the binding falls back to its
            // fallback value.
            if (!(value is bool))
            {
                return System.Windows.DependencyProperty.UnsetValue;
            }

            bool valueDecoded = (bool)value;
            if (valueDecoded)
            {
                // Translated on every call, so the text follows the current language.
                return TranslationEngine.Engine.TranslateString("Text_Yes");
            }
            else
            {
                return TranslationEngine.Engine.TranslateString("Text_No");
            }
        }

        /// <summary>
        /// Aktuell wird die KonvertierungZurück nicht unterstützt.
        /// </summary>
        /// <param name="value">wert</param>
        /// <param name="targetType">targetType</param>
        /// <param name="parameter">parameter</param>
        /// <param name="culture">culture</param>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
