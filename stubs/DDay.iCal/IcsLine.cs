// Part of the DDay.iCal stand-in: one iCalendar content line (name, parameters, value).
using System;
using System.Collections.Generic;

namespace DDay.iCal
{
    internal class IcsLine
    {
        internal string Name = "";
        internal string Value = "";
        internal readonly Dictionary<string, string> Parameters = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        internal string Param(string name) { return Parameters.TryGetValue(name, out string v) ? v : null; }

        /// <summary>TEXT values with their escapes undone.</summary>
        internal string Text { get { return Value.Replace("\\n", "\n").Replace("\\N", "\n").Replace("\\,", ",").Replace("\\;", ";").Replace("\\\\", "\\"); } }
    }
}
