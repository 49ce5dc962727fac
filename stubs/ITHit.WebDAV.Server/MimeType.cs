// Stands in for ITHit's MimeType (WebDAV server engine): extension to MIME type, from ASP.NET's table plus the entries added at run time.
using System.Collections.Concurrent;
using System.Web;

namespace ITHit.WebDAV.Server
{
    public static class MimeType
    {
        private static readonly ConcurrentDictionary<string, string> Extra = new ConcurrentDictionary<string, string>();

        private static string Key(string extension) { return (extension ?? "").Trim().TrimStart('.').ToLowerInvariant(); }

        public static void ExtendTypesTable(string extension, string mimeType)
        {
            if (Key(extension).Length > 0 && !string.IsNullOrEmpty(mimeType)) Extra[Key(extension)] = mimeType;
        }

        /// <summary>null for an extension no table knows.</summary>
        public static string GetMimeType(string extension)
        {
            string key = Key(extension), type;
            if (key.Length == 0) return null;
            if (Extra.TryGetValue(key, out type)) return type;
            type = MimeMapping.GetMimeMapping("x." + key);
            return type == "application/octet-stream" ? null : type;
        }
    }
}
