using System.Collections.Generic;

namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// A controller enum value with the translation key of each member; Text is the key of the
    /// current value, or null for a value with none.
    /// </summary>
    public class EnumData : DataObject
    {
        private int _value;

        public EnumData(IDictionary<int, string> translations)
        {
            Translations = translations;
        }

        public IDictionary<int, string> Translations { get; private set; }

        public int Value
        {
            get { return _value; }
            set
            {
                SetValue(ref _value, value, nameof(Value));
                OnPropertyChanged(nameof(Text));
            }
        }

        public string Text => Translations != null && Translations.TryGetValue(Value, out var text) ? text : null;
    }
}
