// Stands in for ITHit's ILockNull (WebDAV server engine): a locked placeholder that MKCOL or PUT turns into a folder or file.
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server
{
    public interface ILockNull
    {
        WebDAVResponse ConvertToFolder();
        WebDAVResponse ConvertToResource();
    }
}
