// Stands in for ITHit's IResumableUpload (WebDAV server engine): a file that takes its content in ranges (Content-Range).
using System.IO;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server.ResumableUpload
{
    public interface IResumableUpload
    {
        WebDAVResponse SaveFromStream(long startIndex, long totalContentLength, Stream content, string contentType);
        WebDAVResponse CancelUpload();
    }
}
