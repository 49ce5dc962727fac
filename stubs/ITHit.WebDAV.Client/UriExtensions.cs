// Part of the ITHit WebDAV client stand-in: joins a folder URI and an item name, escaping the name.
using System;

namespace ITHit.WebDAV.Client
{
    internal static class UriExtensions
    {
        internal static Uri Combine(this Uri folder, string name)
        {
            bool isFolder = name.EndsWith("/");
            string escaped = Uri.EscapeDataString(name.TrimEnd('/'));
            return new Uri(folder, escaped + (isFolder ? "/" : ""));
        }
    }
}
