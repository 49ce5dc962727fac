// Part of the ITHit WebDAV client stand-in: a WebDAV resource (GET, PUT).
using System;
using System.Collections.Generic;
using System.IO;

namespace ITHit.WebDAV.Client
{
    internal class Resource : HierarchyItem, IResource
    {
        internal Resource(WebDavSession session, Uri href, string displayName, DateTime created, DateTime modified, List<Property> properties, long length, string contentType)
            : base(session, href, displayName, created, modified, properties)
        {
            ContentLength = length;
            ContentType = contentType;
        }

        public override ItemType ItemType { get { return ItemType.Resource; } }
        public long ContentLength { get; }
        public string ContentType { get; }

        public void Download(string filename)
        {
            using (var s = GetReadStream())
            using (var f = File.Create(filename)) s.CopyTo(f);
        }

        public void Upload(string filename) { new DavRequest(Session).Send("PUT", Href, File.ReadAllBytes(filename), null); }

        public Stream GetReadStream() { return new DavRequest(Session).Get(Href); }
    }
}
