// Stands in for ITHit's IResource (WebDAV server engine): a file with content.
using System.IO;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server
{
    public interface IResource : IHierarchyItem
    {
        string ContentType { get; }
        long ContentLength { get; }
        WebDAVResponse WriteToStream(Stream output, long startIndex, long count);
        WebDAVResponse SaveFromStream(Stream content, string contentType);
    }
}
