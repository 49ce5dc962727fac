using System;
using System.Windows;

namespace item.FenriVo.Translation
{
    public class TranslatedString : DependencyObject
    {
        #region private data members

        private EventHandler _cultureChangedEventHandler;

        #endregion
        #region private (static) readonly fields (dependency properties)

        private static readonly DependencyPropertyKey TextPropertyKey =
            DependencyProperty.RegisterReadOnly("Text", typeof(string), typeof(TranslatedString), new FrameworkPropertyMetadata(string.Empty, null, CoerceText));

        #endregion

        #region public (readonly) properties

        public static readonly DependencyProperty TextProperty = TextPropertyKey.DependencyProperty;

        #endregion
        #region public properties

        public string Key { get; private set; }

        public string Text
        {
            get
            {
                return (string)GetValue(TextProperty);
            }
        }

        #endregion

        #region property changed callback (Coerce[PROPERTY_NAME][PROPERTY_VALUE])

        /// <summary>
        /// The incoming value is ignored. Text has no public setter, so this callback is its only
        /// source, recomputing the translation of Key whenever CoerceValue runs.
        /// </summary>
        private static object CoerceText(DependencyObject sender, object value)
        {
            var thisTranslatedString = (TranslatedString)sender;

            // can happen when the setter for the text property is called but the
            // TranslationEngine is not initialized. In this case just return the
            // key.
            if (TranslationEngine.Engine != null)
            {
                return TranslationEngine.Engine.TranslateString(thisTranslatedString.Key);
            }
            else return thisTranslatedString.Key;
        }

        #endregion

        #region ctor

        public TranslatedString(string key)
        {
            // Key must be assigned before the coercion below, because CoerceText reads it.
            Key = key;
            // Kept in a field so this delegate instance stays referenced while the object lives.
            _cultureChangedEventHandler = new EventHandler(OnCultureChanged);

            // subscribe to event handler
            CultureEventManager.Add(_cultureChangedEventHandler);

            // coerce the initial value
            CoerceValue(TextProperty);
        }

        #endregion

        #region event callbacks

        private void OnCultureChanged(object sender, EventArgs e)
        {
            try
            {
                // coerce the value again for the new culture
                CoerceValue(TextProperty);
            }
            // in cases when the TranslationEngine is not initialised, just
            // catch the exception and return.
            catch
            {
                // Any exception from the coercion is swallowed, so Text keeps its last value.
                return;
            }

        }

        #endregion
    }
}
