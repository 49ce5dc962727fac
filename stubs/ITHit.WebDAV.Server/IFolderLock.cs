// Stands in for ITHit's IFolderLock (WebDAV server engine): a folder that can hold lock-null items (LOCK on an unmapped URL).
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server
{
    public interface IFolderLock
    {
        WebDAVResponse CreateLockNull(string name, ref LockInfo lockInfo);
    }
}
