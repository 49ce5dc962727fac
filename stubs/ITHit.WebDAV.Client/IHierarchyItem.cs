// Stands in for ITHit's IHierarchyItem (WebDAV client): a folder or resource on the server.
using System;

namespace ITHit.WebDAV.Client
{
    public interface IHierarchyItem
    {
        Uri Href { get; }
        string DisplayName { get; }
        ItemType ItemType { get; }
        DateTime CreationDate { get; }
        DateTime LastModified { get; }
        void Delete();
        void CopyTo(IFolder destinationFolder, string destinationName, bool deep, bool overwrite);
        void MoveTo(IFolder destinationFolder, string destinationName, bool overwrite);
        void UpdateProperties(Property[] propertiesToAddOrUpdate, PropertyName[] propertiesToDelete);
        Property[] GetAllProperties();
    }
}
