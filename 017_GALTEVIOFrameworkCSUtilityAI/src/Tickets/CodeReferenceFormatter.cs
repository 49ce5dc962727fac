/*
 * Builds a short fenced snippet from Markdown or plain text. It keeps the first lines of the text,
 * dropping table rows outside code fences, lines starting with "---" or "===", and blank lines at
 * the start or after another blank. It then trims trailing blank lines and wraps the result in a
 * code fence when the result contains none.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using GALTEVIO.Framework;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    public static class CodeReferenceFormatter
    {
        /// <summary>
        /// maxLines counts kept lines, not input lines. The limit is checked after a line is added,
        /// so a maxLines of 0 or less still keeps one line.
        /// </summary>
        public static string ExtractCodeExcerpt(string content, string language = "", int maxLines = 8)
        {
            if (string.IsNullOrWhiteSpace(content)) return "";
            
            // All three line-ending styles are split here, and the result is rejoined with "\n".
            string[] lines = content.Split(new[] {"\r\n", "\r", "\n"}, StringSplitOptions.None);
            List<string> resultLines = new List<string>();
            bool inCodeBlock = false;
            
            foreach (string line in lines)
            {
                string trimmed = line.Trim();
                
                // skip table rows
                if (trimmed.StartsWith("|") && !inCodeBlock) { continue; }
                
                // skip markdown node
                if (trimmed.StartsWith("---") || trimmed.StartsWith("===")) { continue; }
                
                // Skipping a blank line at the start or after an empty kept line collapses runs of
                // empty lines into one.
                if (string.IsNullOrWhiteSpace(line) && (resultLines.Count == 0 || resultLines.Last() == "")) { continue; }
                
                // check markdown code block
                if (trimmed.StartsWith("```")) { inCodeBlock = !inCodeBlock; }
                
                resultLines.Add(line);
                if (resultLines.Count >= maxLines) break;
            }
            
            // remove until not empty
            while (resultLines.Count > 0 && string.IsNullOrWhiteSpace(resultLines.Last())) 
                resultLines.RemoveAt(resultLines.Count - 1);

            string excerpt = string.Join("\n", resultLines);
            
            // still no markdown, add markdown fence
            if (!excerpt.Contains("```"))
            {
                // For example, "var x = 1;" with no language becomes "```csharp\nvar x = 1;\n```".
                // Content where every line is skipped yields an empty fenced block.
                string lang = !string.IsNullOrWhiteSpace(language) ? language : "csharp";
                excerpt = "```" + lang + "\n" + excerpt + "\n```";
            }
            return excerpt;
        }
    }
}
