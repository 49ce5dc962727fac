// Stands in for ITHit's GET/HEAD handler (WebDAV server engine): a file's content, whole or one byte range.
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class GetMethod : MethodBase
    {
        internal GetMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            var resource = item as IResource;
            if (item == null) { HttpResponse.StatusCode = 404; return; }
            if (resource == null) { HttpResponse.StatusCode = 405; return; }

            long length = resource.ContentLength, start = 0, count = length;
            Match range = Regex.Match(request.Headers["Range"] ?? "", @"^\s*bytes\s*=\s*(\d*)\s*-\s*(\d*)\s*$");
            if (range.Success && (range.Groups[1].Length > 0 || range.Groups[2].Length > 0))
            {
                if (range.Groups[1].Length == 0)
                {
                    count = Math.Min(length, long.Parse(range.Groups[2].Value, CultureInfo.InvariantCulture));
                    start = length - count;
                }
                else
                {
                    start = long.Parse(range.Groups[1].Value, CultureInfo.InvariantCulture);
                    long end = range.Groups[2].Length > 0 ? Math.Min(length - 1, long.Parse(range.Groups[2].Value, CultureInfo.InvariantCulture)) : length - 1;
                    count = end - start + 1;
                }
                if (start >= length || count <= 0)
                {
                    HttpResponse.StatusCode = 416;
                    HttpResponse.AppendHeader("Content-Range", "bytes */" + length);
                    return;
                }
                HttpResponse.StatusCode = 206;
                HttpResponse.AppendHeader("Content-Range", "bytes " + start + "-" + (start + count - 1) + "/" + length);
            }
            else HttpResponse.StatusCode = 200;

            HttpResponse.ContentType = resource.ContentType;
            HttpResponse.AppendHeader("Accept-Ranges", "bytes");
            HttpResponse.AppendHeader("Last-Modified", resource.Modified.ToUniversalTime().ToString("R", CultureInfo.InvariantCulture));
            if (request.HttpMethod == "HEAD")
            {
                HttpResponse.AppendHeader("Content-Length", count.ToString(CultureInfo.InvariantCulture));
                return;
            }
            resource.WriteToStream(HttpResponse.OutputStream, start, count);
        }
    }
}
