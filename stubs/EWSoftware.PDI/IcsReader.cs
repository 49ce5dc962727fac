// Part of the EWSoftware PDI stand-in: reads iCalendar (RFC 5545) text into components and content lines, and turns dates, durations and rules into .NET values.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace EWSoftware.PDI
{
    internal static class IcsReader
    {
        /// <summary>Unfolds the lines and nests BEGIN/END blocks; the result is a root holding the top components.</summary>
        internal static IcsComponent Read(TextReader reader)
        {
            var raw = new List<string>();
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                // Unfolding matches RFC 5545: a line starting with one space or tab continues the
                // previous line, and only that first whitespace character is dropped.
                if ((line.StartsWith(" ") || line.StartsWith("\t")) && raw.Count > 0) raw[raw.Count - 1] += line.Substring(1);
                else if (line.Trim().Length > 0) raw.Add(line);
            }
            var root = new IcsComponent();
            var stack = new Stack<IcsComponent>();
            stack.Push(root);
            foreach (string r in raw)
            {
                IcsLine l = Parse(r);
                if (l.Name == "BEGIN") { var c = new IcsComponent { Name = l.Value.Trim().ToUpperInvariant() }; stack.Peek().Children.Add(c); stack.Push(c); }
                else if (l.Name == "END") { if (stack.Count > 1) stack.Pop(); }
                else stack.Peek().Lines.Add(l);
            }
            if (!root.Children.Any(c => c.Name == "VCALENDAR")) throw new FormatException("The text holds no VCALENDAR.");
            return root;
        }

        private static IcsLine Parse(string text)
        {
            var l = new IcsLine();
            int colon = -1;
            bool quoted = false;
            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '"') quoted = !quoted;
                else if (text[i] == ':' && !quoted) { colon = i; break; }
            }
            string head = colon < 0 ? text : text.Substring(0, colon);
            l.Value = colon < 0 ? "" : text.Substring(colon + 1);
            string[] parts = head.Split(';');
            l.Name = parts[0].Trim().ToUpperInvariant();
            foreach (string p in parts.Skip(1))
            {
                int eq = p.IndexOf('=');
                if (eq > 0) l.Parameters[p.Substring(0, eq)] = p.Substring(eq + 1).Trim('"');
            }
            return l;
        }

        /// <summary>Reads a DATE or DATE-TIME value: "Z" is UTC, a TZID is looked up on this machine or in the calendar's VTIMEZONE, else the time is local.</summary>
        internal static bool Date(IcsLine line, IcsComponent calendar, out DateTime value, out DateTime utc, out bool dateOnly)
        {
            value = utc = DateTime.MinValue;
            dateOnly = false;
            if (line == null) return false;
            // Only the first of several comma-separated values is read, although RFC 5545 allows
            // lists in one line (EXDATE, RDATE); VEvent splits EXDATE itself before calling here.
            string v = line.Value.Split(',')[0].Trim();
            string[] formats = { "yyyyMMdd'T'HHmmss'Z'", "yyyyMMdd'T'HHmmss", "yyyyMMdd'T'HHmm", "yyyyMMdd" };
            if (!DateTime.TryParseExact(v, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out value)) return false;
            dateOnly = v.Length == 8;
            if (v.EndsWith("Z")) { value = DateTime.SpecifyKind(value, DateTimeKind.Utc); utc = value; return true; }
            utc = ToUtc(value, line.Param("TZID"), calendar);
            return true;
        }

        private static DateTime ToUtc(DateTime local, string tzid, IcsComponent calendar)
        {
            if (!string.IsNullOrEmpty(tzid))
            {
                try { return TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(local, DateTimeKind.Unspecified), TimeZoneInfo.FindSystemTimeZoneById(tzid)); }
                catch (Exception ex) when (ex is TimeZoneNotFoundException || ex is InvalidTimeZoneException || ex is ArgumentException) { }
                var zone = calendar?.Components("VTIMEZONE").FirstOrDefault(z => z.Line("TZID")?.Value == tzid);
                if (zone != null)
                {
                    // The observance (STANDARD or DAYLIGHT) that started last before the time sets the offset.
                    TimeSpan? offset = null;
                    DateTime best = DateTime.MinValue;
                    foreach (var o in zone.Children)
                    {
                        if (!Date(o.Line("DTSTART"), null, out DateTime start, out _, out _)) continue;
                        // The observance's RRULE and RDATE lines are not read. Each observance is
                        // taken to start on the same month, day and time every year as its
                        // DTSTART; for example, DTSTART 19700329T020000 gives 20240329T020000 for
                        // a time in July 2024.
                        DateTime yearStart = start.AddYears(Math.Max(0, local.Year - start.Year));
                        if (yearStart > local) yearStart = yearStart.AddYears(-1);
                        if (yearStart >= best && yearStart <= local && TryOffset(o.Line("TZOFFSETTO")?.Value, out TimeSpan to)) { best = yearStart; offset = to; }
                    }
                    if (offset.HasValue) return DateTime.SpecifyKind(local - offset.Value, DateTimeKind.Utc);
                }
            }
            return TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(local, DateTimeKind.Local));
        }

        private static bool TryOffset(string text, out TimeSpan offset)
        {
            offset = TimeSpan.Zero;
            if (string.IsNullOrEmpty(text) || text.Length < 5) return false;
            int sign = text[0] == '-' ? -1 : 1;
            offset = new TimeSpan(int.Parse(text.Substring(1, 2), CultureInfo.InvariantCulture), int.Parse(text.Substring(3, 2), CultureInfo.InvariantCulture), 0);
            if (sign < 0) offset = offset.Negate();
            return true;
        }

        /// <summary>Reads a DURATION such as "-PT15M", "P1D" or "P2W".</summary>
        internal static TimeSpan? Duration(string text)
        {
            if (string.IsNullOrEmpty(text)) return null;
            text = text.Trim().ToUpperInvariant();
            int sign = text.StartsWith("-") ? -1 : 1;
            text = text.TrimStart('+', '-');
            if (!text.StartsWith("P")) return null;
            var result = TimeSpan.Zero;
            string number = "";
            bool time = false;
            foreach (char c in text.Substring(1))
            {
                if (char.IsDigit(c)) { number += c; continue; }
                int n = number.Length > 0 ? int.Parse(number, CultureInfo.InvariantCulture) : 0;
                number = "";
                switch (c)
                {
                    case 'T': time = true; break;
                    case 'W': result += TimeSpan.FromDays(7 * n); break;
                    case 'D': result += TimeSpan.FromDays(n); break;
                    case 'H': result += TimeSpan.FromHours(n); break;
                    // RFC 5545 durations have no month unit, but here an M before T counts as 30
                    // days. Any letter without a case drops the number before it.
                    case 'M': result += time ? TimeSpan.FromMinutes(n) : TimeSpan.FromDays(30 * n); break;
                    case 'S': result += TimeSpan.FromSeconds(n); break;
                }
            }
            return sign < 0 ? result.Negate() : result;
        }

        /// <summary>Splits an RRULE value into its parts, e.g. FREQ=WEEKLY;BYDAY=MO,WE.</summary>
        internal static Dictionary<string, string> Rule(string value)
        {
            var parts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (string p in value.Split(';'))
            {
                int eq = p.IndexOf('=');
                if (eq > 0) parts[p.Substring(0, eq).Trim()] = p.Substring(eq + 1).Trim();
            }
            return parts;
        }

        internal static List<int> Numbers(Dictionary<string, string> rule, string name)
        {
            var list = new List<int>();
            if (rule.TryGetValue(name, out string v))
                foreach (string s in v.Split(','))
                    if (int.TryParse(s, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out int n)) list.Add(n);
            return list;
        }

        /// <summary>BYDAY entries such as "MO", "2TU" or "-1FR" as (ordinal, weekday).</summary>
        internal static List<KeyValuePair<int, DayOfWeek>> Days(Dictionary<string, string> rule)
        {
            var list = new List<KeyValuePair<int, DayOfWeek>>();
            if (!rule.TryGetValue("BYDAY", out string v)) return list;
            string[] names = { "SU", "MO", "TU", "WE", "TH", "FR", "SA" };
            foreach (string s in v.Split(','))
            {
                string t = s.Trim().ToUpperInvariant();
                if (t.Length < 2) continue;
                int day = Array.IndexOf(names, t.Substring(t.Length - 2));
                if (day < 0) continue;
                int.TryParse(t.Substring(0, t.Length - 2), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, out int n);
                list.Add(new KeyValuePair<int, DayOfWeek>(n, (DayOfWeek)day));
            }
            return list;
        }
    }
}
