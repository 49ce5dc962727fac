// Stands in for ITHit's IFolder (WebDAV server engine): a collection holding other items.
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server
{
    public interface IFolder : IHierarchyItem
    {
        IHierarchyItem[] Children { get; }
        WebDAVResponse CreateResource(string name);
        WebDAVResponse CreateFolder(string name);
    }
}
