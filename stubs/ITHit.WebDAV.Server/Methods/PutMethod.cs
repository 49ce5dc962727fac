// Stands in for ITHit's PUT/POST handler (WebDAV server engine): creates the file if needed and saves the body, resumable through Content-Range.
using System.Globalization;
using System.Text.RegularExpressions;
using ITHit.WebDAV.Server.Response;
using ITHit.WebDAV.Server.ResumableUpload;

namespace ITHit.WebDAV.Server.Methods
{
    internal sealed class PutMethod : MethodBase
    {
        internal PutMethod(Engine engine) : base(engine) { }

        public override void ProcessRequest(Request request, IResponse response, IHierarchyItem item)
        {
            bool created = false;
            if (item is IFolder) { HttpResponse.StatusCode = 405; return; }
            var lockNull = item as ILockNull;
            if (lockNull != null)
            {
                WebDAVResponse converted = lockNull.ConvertToResource();
                if (!converted.IsSuccess) { Answer(converted); return; }
                created = true;
            }
            if (item == null)
            {
                IFolder parent = ParentFolder(ItemPath);
                if (parent == null) { HttpResponse.StatusCode = 409; return; }
                WebDAVResponse made = parent.CreateResource(Engine.LastSegment(ItemPath));
                if (!made.IsSuccess) { Answer(made); return; }
                item = Engine.GetHierarchyItem(ItemPath);
                created = true;
            }

            // "Content-Range: bytes 100-199/500" sends bytes 100 to 199 of 500.
            long start = 0, total = request.ContentLength;
            Match range = Regex.Match(request.Headers["Content-Range"] ?? "", @"bytes\s+(\d+)-\d+/(\d+)");
            if (range.Success)
            {
                start = long.Parse(range.Groups[1].Value, CultureInfo.InvariantCulture);
                total = long.Parse(range.Groups[2].Value, CultureInfo.InvariantCulture);
            }

            WebDAVResponse result;
            var resumable = item as IResumableUpload;
            var resource = item as IResource;
            if (resumable != null) result = resumable.SaveFromStream(start, total, request.InputStream, request.ContentType);
            else if (resource != null) result = resource.SaveFromStream(request.InputStream, request.ContentType);
            else { HttpResponse.StatusCode = 409; return; }
            Answer(result, created ? 201 : 0);
        }
    }
}
