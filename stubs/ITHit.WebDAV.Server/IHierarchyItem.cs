// Stands in for ITHit's IHierarchyItem (WebDAV server engine): a file or folder the engine serves.
using System;
using ITHit.WebDAV.Server.Response;

namespace ITHit.WebDAV.Server
{
    public interface IHierarchyItem
    {
        string Name { get; }
        DateTime Created { get; }
        DateTime Modified { get; }
        IFolder Parent { get; }
        string Path { get; }
        WebDAVResponse CopyTo(IFolder folder, string destName, bool deep);
        WebDAVResponse MoveTo(IFolder folder, string destName);
        WebDAVResponse Delete();
        /// <summary>Fills props with the item's properties; null asks for all of them.</summary>
        WebDAVResponse GetProperties(ref Property[] props);
        WebDAVResponse GetPropertyNames(ref Property[] props);
        WebDAVResponse UpdateProperties(Property[] setProps, Property[] delProps);
    }
}
