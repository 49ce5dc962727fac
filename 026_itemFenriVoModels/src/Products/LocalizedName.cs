using System.Collections.Generic;
using System.Globalization;

namespace item.FenriVo.Models
{
    /// <summary>
    /// A name in several languages; Text is the one of the current UI language, else the first.
    /// </summary>
    public class LocalizedName
    {
        public IDictionary<string, string> Names { get; } = new Dictionary<string, string>();

        public string Key { get; set; }

        public string Text
        {
            get
            {
                if (Names.TryGetValue(CultureInfo.CurrentUICulture.TwoLetterISOLanguageName, out var name))
                    return name;
                foreach (var first in Names.Values)
                    return first;
                return Key;
            }
        }

        public override string ToString() => Text;
    }
}
