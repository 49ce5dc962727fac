// Part of the ITHit WebDAV client stand-in: what folders and resources share (DELETE, COPY, MOVE, PROPPATCH, PROPFIND).
using System;
using System.Collections.Generic;

namespace ITHit.WebDAV.Client
{
    internal abstract class HierarchyItem : IHierarchyItem
    {
        protected HierarchyItem(WebDavSession session, Uri href, string displayName, DateTime created, DateTime modified, List<Property> properties)
        {
            Session = session; Href = href; DisplayName = displayName; CreationDate = created; LastModified = modified; Properties = properties;
        }

        protected WebDavSession Session { get; }
        internal List<Property> Properties { get; }
        public Uri Href { get; }
        public string DisplayName { get; }
        public abstract ItemType ItemType { get; }
        public DateTime CreationDate { get; }
        public DateTime LastModified { get; }

        public void Delete() { new DavRequest(Session).Send("DELETE", Href, null, null); }

        public void CopyTo(IFolder destinationFolder, string destinationName, bool deep, bool overwrite)
        {
            new DavRequest(Session).Send("COPY", Href, null, Headers(destinationFolder, destinationName, overwrite, deep ? "infinity" : "0"));
        }

        public void MoveTo(IFolder destinationFolder, string destinationName, bool overwrite)
        {
            new DavRequest(Session).Send("MOVE", Href, null, Headers(destinationFolder, destinationName, overwrite, null));
        }

        public void UpdateProperties(Property[] propertiesToAddOrUpdate, PropertyName[] propertiesToDelete)
        {
            new DavRequest(Session).PropPatch(Href, propertiesToAddOrUpdate, propertiesToDelete);
        }

        public Property[] GetAllProperties() { return Properties.ToArray(); }

        private static Dictionary<string, string> Headers(IFolder folder, string name, bool overwrite, string depth)
        {
            string target = folder.Href.ToString().TrimEnd('/') + "/" + Uri.EscapeDataString(name);
            var h = new Dictionary<string, string> { { "Destination", target }, { "Overwrite", overwrite ? "T" : "F" } };
            if (depth != null) h["Depth"] = depth;
            return h;
        }
    }
}
