/*
 * Turns a JSON description of a document into Markdown text. In an object, each property name
 * picks a renderer from the Converters table (ignoring case) and the property's value becomes that
 * renderer's input. Arrays are rendered item by item and joined with newlines, and scalars print
 * as their text. Renderers get a callback into Convert, so list items can hold whole nested
 * sub-documents. A prefix is placed before every output line. ConvertAsync follows the same rules
 * but runs renderers on the thread pool and converts array items concurrently. An unknown key
 * throws InvalidOperationException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace GALTEVIO.FrameworkCS.Utility.AI
{
    public static class JsonToMarkdown
    {
        /// <summary>
        /// JToken.Parse throws on malformed JSON before any rendering starts.
        /// </summary>
        public static string Convert(string json, string prefix = "", string typeOverride = null)
        {
            var token = JToken.Parse(json);
            return Convert(token, prefix, typeOverride);
        }

        public static Task<string> ConvertAsync(string json, string prefix = "", string typeOverride = null)
        {
            var token = JToken.Parse(json);
            return ConvertAsync(token, prefix, typeOverride);
        }

        /// <summary>
        /// The checks run in a fixed order: scalar, then array, then typeOverride, then object. As
        /// a result, a scalar ignores typeOverride, and an array passes the override on to each of
        /// its items. Example: {"h1":"T","hr":null} becomes "# T\n---\n".
        /// </summary>
        public static string Convert(JToken data, string prefix = "", string typeOverride = null)
        {
            if (prefix == null) prefix = "";

            // scalar
            if (IsScalar(data))
            {
                return Indento(Safe(data), prefix);
            }

            // array 
            if (data is JArray array)
            {
                // Each item is converted with an empty prefix and then prefixed line by line, so
                // every line of a multi-line item gets the prefix.
                var pieces = new List<string>(array.Count);
                foreach (var item in array)
                {
                    var inner = Convert(item, "", typeOverride);
                    pieces.Add(Indento(inner, prefix));
                }
                return string.Join("\n", pieces);
            }

            // type override
            if (!string.IsNullOrEmpty(typeOverride))
            {
                // The override renders the whole token with one converter. Nested calls made
                // through the callback do not carry the override.
                var fn = GetConverterOrThrow(typeOverride);
                string result = fn(data, t => Convert(t, ""));
                return Indento(result, prefix) + "\n";
            }

            // 物件：根據鍵執行同名轉換
            if (data is JObject obj)
            {
                var sb = new StringBuilder();
                foreach (var prop in obj.Properties())
                {
                    string key = prop.Name;

                    // 按指定規則查找 converter
                    var func = GetConverterOrThrow(key);
                    string piece = func(prop.Value, t => Convert(t, ""));

                    // Every block ends with a single '\n', so consecutive blocks are placed on
                    // adjacent lines.
                    sb.Append(Indento(piece, prefix)).Append('\n');
                }
                return sb.ToString();
            }

            // 其他型別
            return Indento(Safe(data), prefix);
        }

        public static async Task<string> ConvertAsync(JToken data, string prefix = "", string typeOverride = null)
        {
            if (prefix == null) prefix = "";

            if (IsScalar(data))
                return Indento(Safe(data), prefix);

            if (data is JArray arr)
            {
                // Select only creates the tasks. Task.WhenAll enumerates them all so they run
                // concurrently, and it returns results in the input order.
                var tasks = arr.Select(async item =>
                {
                    string inner = await ConvertAsync(item, "", typeOverride).ConfigureAwait(false);
                    return Indento(inner, prefix);
                });

                string[] pieces = await Task.WhenAll(tasks).ConfigureAwait(false);
                return string.Join("\n", pieces);
            }
            if (!string.IsNullOrEmpty(typeOverride))
            {
                var func = GetConverterOrThrow(typeOverride);
                // Task.Run moves the renderer onto the thread pool. Any nested conversion it
                // requests goes through the synchronous Convert.
                string result = await Task.Run(() => func(data, t => Convert(t, ""))).ConfigureAwait(false);
                return Indento(result, prefix) + "\n";
            }

            if (data is JObject obj)
            {
                var parts = new List<string>();

                // Properties are awaited one at a time, so object members render in order and not
                // in parallel as array items do.
                foreach (var prop in obj.Properties())
                {
                    string key = prop.Name;
                    var func = GetConverterOrThrow(key);
                    string piece = await Task.Run(() => func(prop.Value, t => Convert(t, ""))).ConfigureAwait(false);
                    parts.Add(Indento(piece, prefix) + "\n");
                }

                // Each piece already ends with "\n", so this concatenation yields the same text as
                // the synchronous path.
                return string.Concat(parts);
            }

            // 其他型別
            return Indento(Safe(data), prefix);
        }

        /// <summary>
        /// This is a public, shared, mutable table, so adding or replacing an entry changes every
        /// later conversion. Keys ignore case, so "H1" and "h1" select the same renderer. The
        /// second argument is the callback into Convert, and only the list renderers use it.
        /// </summary>
        public static readonly Dictionary<string, Func<JToken, Func<JToken, string>, string>> Converters =
            new Dictionary<string, Func<JToken, Func<JToken, string>, string>>(StringComparer.OrdinalIgnoreCase)
        {
            // heading: "text"
            { "h1", (input, _) => "# "      + Safe(input) },
            { "h2", (input, _) => "## "     + Safe(input) },
            { "h3", (input, _) => "### "    + Safe(input) },
            { "h4", (input, _) => "#### "   + Safe(input) },
            { "h5", (input, _) => "##### "  + Safe(input) },
            { "h6", (input, _) => "###### " + Safe(input) },

            // paragraph: ["para1", "para2"]
            { "p", (input, __) =>
                {
                    // Array elements become separate paragraphs separated by a blank line. For
                    // example, ["a","b"] becomes "a\n\nb".
                    if (input is JArray arr)
                        return string.Join("\n\n", arr.Select(a => Safe(a)));
                    return Safe(input);
                } },

            // blockquote: ["quote line 1", "quote line 2"]
            { "blockquote", (input, __) =>
                {
                    // Each element becomes one "> " line. Only the first line of an element that
                    // contains newlines gets the marker.
                    IEnumerable<string> lines = (input is JArray arr)
                        ? arr.Select(a => Safe(a))
                        : new[] { Safe(input) };

                    return string.Join("\n", lines.Select(l => "> " + l));
                } },

            // horizontal rule
            { "hr", (input, __) => "---" },

            // code: {"language": "csharp", "content": ["code line 1", "code line 2"]}
            { "code", (input, __) =>
                {
                    // For example, {"language":"csharp","content":["a","b"]} becomes
                    // "```csharp\na\nb\n```". A missing language gives a bare opening fence.
                    var langTok  = input?["language"];
                    var contTok  = input?["content"];
                    string lang  = langTok == null ? "" : langTok.ToString();
                    string code;

                    if (contTok is JArray arr)
                        code = string.Join("\n", arr.Select(x => Safe(x)));
                    else
                        code = Safe(contTok);

                    var sb = new StringBuilder();
                    sb.Append("```").Append(lang).Append('\n');
                    sb.Append(code).Append('\n');
                    sb.Append("```");
                    return sb.ToString();
                } },

            // link: {"title": "...", "source": "..."}
            { "link", (input, __) =>
                {
                    // A missing title or source becomes empty, so {"source":"a.md"} becomes
                    // "[](a.md)".
                    string title  = input == null ? "" : (input["title"]  == null ? "" : input["title"].ToString());
                    string source = input == null ? "" : (input["source"] == null ? "" : input["source"].ToString());
                    return "[" + title + "](" + source + ")";
                } },

            // image: {"title": "...", "source": "...", "alt": "..."}
            { "img", (input, __) =>
                {
                    // The title is added in quotes only when it is non-empty. For example,
                    // {"alt":"A","source":"p.png","title":"T"} becomes ![A](p.png "T"). An array
                    // input gives one image per line.
                    Func<JToken, string> single = t =>
                    {
                        string title  = t == null ? null : (t["title"]  == null ? null : t["title"].ToString());
                        string source = t == null ? "" : (t["source"] == null ? "" : t["source"].ToString());
                        string alt    = t == null ? "" : (t["alt"]    == null ? "" : t["alt"].ToString());
                        string titlePart = string.IsNullOrEmpty(title) ? "" : ($" \"{title}\"");
                        return $"![{alt}]({source}{titlePart})";
                    };

                    if (input is JArray arr)
                        return string.Join("\n", arr.Select(single));
                    return single(input);
                } },

            // unordered list
            { "ul", (input, json2md) => RenderList(input, ordered: false, json2md: json2md) },

            // ordered list
            { "ol", (input, json2md) => RenderList(input, ordered: true,  json2md: json2md) },

            // table
            { "table", (input, __) =>
                {
                    var headersTok = input == null ? null : input["headers"];
                    var rowsTok    = input == null ? null : input["rows"];

                    var headers = (headersTok as JArray)?.Select(h => Safe(h)).ToList() ?? new List<string>();
                    var sb = new StringBuilder();

                    // render headers
                    if (headers.Count > 0)
                    {
                        // The separator row has one "---" cell per header. Without headers, no
                        // header or separator row is written.
                        sb.AppendLine("| " + string.Join(" | ", headers) + " |");
                        sb.AppendLine("| " + string.Join(" | ", headers.Select(_ => "---")) + " |");
                    }

                    // render rows
                    if (rowsTok is JArray rows)
                    {
                        foreach (var row in rows)
                        {
                            List<string> cells;

                            // Array rows are placed by position. Object rows are matched to
                            // headers by exact name, and a missing name leaves an empty cell. Cell
                            // counts are not padded to the header count.
                            if (row is JArray ra)
                            {
                                cells = ra.Select(c => Safe(c)).ToList();
                            }
                            else if (row is JObject rObj)
                            {
                                if (headers.Count > 0)
                                {
                                    cells = headers.Select(h =>
                                    {
                                        JToken val;
                                        return rObj.TryGetValue(h, out val) ? Safe(val) : "";
                                    }).ToList();
                                }
                                else
                                {
                                    // no headers provided using object values in order
                                    cells = rObj.Properties().Select(p => Safe(p.Value)).ToList();
                                }
                            }
                            else
                            {
                                cells = new List<string> { Safe(row) };
                            }

                            sb.AppendLine("| " + string.Join(" | ", cells) + " |");
                        }
                    }

                    // AppendLine ends rows with Environment.NewLine, while other renderers use
                    // "\n". TrimEnd removes only the last line end.
                    return sb.ToString().TrimEnd();
                } }
        };

        /// <summary>
        /// Throws both for a missing key and for a key that is mapped to null.
        /// </summary>
        private static Func<JToken, Func<JToken, string>, string> GetConverterOrThrow(string key)
        {
            Func<JToken, Func<JToken, string>, string> fn;
            if (!Converters.TryGetValue(key, out fn) || fn == null)
                throw new InvalidOperationException("There is no such converter: " + key);
            return fn;
        }

        /// <summary>
        /// JValue kinds not listed here, such as Bytes or Raw, are not scalars. They reach the
        /// typeOverride branch and otherwise fall through to the final Safe branch.
        /// </summary>
        private static bool IsScalar(JToken t)
        {
            JValue v = t as JValue;
            if (v == null) return false;   // 物件或陣列

            // 視需求調整：Guid、TimeSpan、Uri 等也可視為 scalar
            return v.Type == JTokenType.String
                || v.Type == JTokenType.Integer
                || v.Type == JTokenType.Float
                || v.Type == JTokenType.Boolean
                || v.Type == JTokenType.Date
                || v.Type == JTokenType.Null
                || v.Type == JTokenType.Guid
                || v.Type == JTokenType.Uri
                || v.Type == JTokenType.TimeSpan;
        }

        private static string Safe(JToken t)
        {
            // JToken.ToString gives a string value without quotes and gives objects and arrays as
            // indented JSON. A null token yields "".
            return t == null ? "" : t.ToString();
        }

        /// <summary>
        /// With a prefix, "\r\n" is normalized and every line is prefixed, including blank ones.
        /// For example, "a\nb" with "&gt; " becomes "&gt; a\n&gt; b". With an empty prefix, the
        /// text is returned unchanged, without normalization.
        /// </summary>
        private static string Indento(string text, string prefix)
        {
            if (string.IsNullOrEmpty(prefix)) return text ?? string.Empty;
            string s = text ?? string.Empty;

            // 保留字串中單純的換行
            s = s.Replace("\r\n", "\n");
            var lines = s.Split(new[] { '\n' }, StringSplitOptions.None);
            for (int i = 0; i < lines.Length; i++)
                lines[i] = prefix + lines[i];

            return string.Join("\n", lines);
        }

        /// <summary>
        /// Input that is not an array yields an empty string. For example, an ordered ["x","y"]
        /// gives "1. x" and "2. y".
        /// </summary>
        private static string RenderList(JToken input, bool ordered, Func<JToken, string> json2md)
        {
            var arr = input as JArray;
            if (arr == null) return string.Empty;

            var sb = new StringBuilder();
            int index = 1;

            foreach (var item in arr)
            {
                string bullet = ordered ? (index.ToString() + ". ") : "- ";

                // 簡單情況，僅字串或只有 {"content": "value"}
                if (IsSimpleListItem(item))
                {
                    // A content-only object is printed as its value.
                    JObject simpleObj = item as JObject;
                    // Calling First is sound here because IsSimpleListItem only passes objects
                    // that have exactly one property.
                    sb.AppendLine(bullet + Safe(simpleObj != null ? simpleObj.Properties().First().Value : item));
                }
                else
                {
                    // 以轉換器 JSON to Markdown 複雜狀況
                    string body = (item is JObject || item is JArray)
                        ? json2md(item)
                        : Safe(item);

                    // 後續行縮排
                    body = body.Replace("\r\n", "\n");
                    var lines = body.Split(new[] { '\n' }, StringSplitOptions.None);

                    if (lines.Length == 0)
                    {
                        sb.AppendLine(bullet);
                    }
                    else
                    {
                        sb.AppendLine(bullet + lines[0]);
                        for (int i = 1; i < lines.Length; i++)
                        {
                            // Continuation lines get two spaces so they stay inside the list item.
                            sb.AppendLine("  " + lines[i]);
                        }
                    }
                }

                // The counter advances for every item, simple or complex, so numbering follows
                // array positions.
                index++;
            }

            // TrimEnd drops the final line end along with any trailing indented blank lines.
            return sb.ToString().TrimEnd();
        }

        /// <summary>
        /// True for any JValue or for an object whose only property is "content" with a JValue
        /// value; other single-key objects are rendered through their converter.
        /// </summary>
        private static bool IsSimpleListItem(JToken t)
        {
            // 字串
            if (t is JValue) return true;

            // {"content": "value"}
            JObject obj = t as JObject;
            if (obj != null && obj.Properties().Count() == 1)
            {
                JProperty onlyProp = obj.Properties().First();
                JValue only = onlyProp.Value as JValue;
                return only != null && string.Equals(onlyProp.Name, "content", StringComparison.OrdinalIgnoreCase);
            }

            return false;
        }
    }
}
