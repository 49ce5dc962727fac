// Part of the stand-in for Winnovative's PdfConverter: takes the visible text of an HTML page, one line per block.
using System.Collections.Generic;
using System.Net;
using System.Text.RegularExpressions;

namespace Winnovative
{
    internal static class HtmlText
    {
        public static IEnumerable<string> Lines(string html)
        {
            string text = Regex.Replace(html, @"<!--.*?-->|<(script|style|head)\b.*?</\1\s*>", " ", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            text = Regex.Replace(text, @"<br\b[^>]*>|</?(p|div|h[1-6]|li|tr|table|ul|ol|pre|blockquote)\b[^>]*>", "\n", RegexOptions.IgnoreCase);
            text = Regex.Replace(text, @"</t[dh]\s*>", " ", RegexOptions.IgnoreCase);
            text = WebUtility.HtmlDecode(Regex.Replace(text, @"<[^>]*>", ""));
            foreach (string line in text.Split('\n'))
            {
                string trimmed = Regex.Replace(line, @"\s+", " ").Trim();
                if (trimmed.Length > 0)
                {
                    yield return trimmed;
                }
            }
        }
    }
}
