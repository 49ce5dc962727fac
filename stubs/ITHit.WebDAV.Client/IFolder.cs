// Stands in for ITHit's IFolder (WebDAV client): a collection on the server.
namespace ITHit.WebDAV.Client
{
    public interface IFolder : IHierarchyItem
    {
        IHierarchyItem[] GetChildren(bool recursively);
        IFolder CreateFolder(string name);
        IResource CreateResource(string name);
        IResource GetResource(string name);
        IFolder GetFolder(string name);
        bool ItemExists(string name);
    }
}
