// Part of the ITHit WebDAV client stand-in: a WebDAV collection (PROPFIND depth 1, MKCOL, PUT).
using System;
using System.Collections.Generic;
using System.Linq;

namespace ITHit.WebDAV.Client
{
    internal class Folder : HierarchyItem, IFolder
    {
        internal Folder(WebDavSession session, Uri href, string displayName, DateTime created, DateTime modified, List<Property> properties)
            : base(session, href, displayName, created, modified, properties) { }

        public override ItemType ItemType { get { return ItemType.Folder; } }

        public IHierarchyItem[] GetChildren(bool recursively)
        {
            var children = new DavRequest(Session).PropFind(Href, 1).Where(i => i.Href.AbsolutePath.TrimEnd('/') != Href.AbsolutePath.TrimEnd('/')).ToList();
            if (recursively)
                foreach (var f in children.OfType<IFolder>().ToList()) children.AddRange(f.GetChildren(true));
            return children.ToArray();
        }

        public IFolder CreateFolder(string name)
        {
            Uri child = Child(name + "/");
            new DavRequest(Session).Send("MKCOL", child, null, null);
            return Session.OpenFolder(child);
        }

        public IResource CreateResource(string name)
        {
            Uri child = Child(name);
            new DavRequest(Session).Send("PUT", child, new byte[0], null);
            return Session.OpenResource(child);
        }

        public IResource GetResource(string name) { return Session.OpenResource(Child(name)); }
        public IFolder GetFolder(string name) { return Session.OpenFolder(Child(name + "/")); }

        public bool ItemExists(string name)
        {
            try { Session.OpenItem(Child(name)); return true; }
            catch (Exceptions.NotFoundException) { return false; }
        }

        private Uri Child(string name)
        {
            string baseUri = Href.ToString();
            return new Uri(baseUri.EndsWith("/") ? baseUri : baseUri + "/").Combine(name);
        }
    }
}
