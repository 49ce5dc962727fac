// Stands in for ITHit's ILock (WebDAV server engine): an item that can be locked.
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server
{
    public interface ILock
    {
        LockInfo[] ActiveLocks { get; }
        WebDAVResponse Lock(ref LockInfo lockInfo);
        WebDAVResponse RefreshLock(ref LockInfo lockInfo);
        WebDAVResponse Unlock(string lockToken);
    }
}
