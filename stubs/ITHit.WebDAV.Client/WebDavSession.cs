// Stands in for ITHit's WebDavSession (WebDAV client): opens folders and resources on a WebDAV server over HttpWebRequest.
using System;
using System.Net;

namespace ITHit.WebDAV.Client
{
    public class WebDavSession
    {
        public WebDavSession() : this("") { }
        public WebDavSession(string license) { License = license; }

        public string License { get; }
        public ICredentials Credentials { get; set; }
        public int Timeout { get; set; } = 100000;

        public IFolder OpenFolder(string path) { return OpenFolder(new Uri(path)); }
        public IFolder OpenFolder(Uri path) { return OpenItem(path) as IFolder ?? throw new Exceptions.NotFoundException("Not a folder: " + path); }
        public IResource OpenResource(string path) { return OpenResource(new Uri(path)); }
        public IResource OpenResource(Uri path) { return OpenItem(path) as IResource ?? throw new Exceptions.NotFoundException("Not a resource: " + path); }
        public IHierarchyItem OpenItem(string path) { return OpenItem(new Uri(path)); }

        /// <summary>Reads the item's properties with a depth-0 PROPFIND.</summary>
        public IHierarchyItem OpenItem(Uri path)
        {
            foreach (var item in new DavRequest(this).PropFind(path, 0)) return item;
            throw new Exceptions.NotFoundException("Not found: " + path);
        }
    }
}
