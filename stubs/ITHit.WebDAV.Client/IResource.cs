// Stands in for ITHit's IResource (WebDAV client): a file on the server.
using System.IO;

namespace ITHit.WebDAV.Client
{
    public interface IResource : IHierarchyItem
    {
        long ContentLength { get; }
        string ContentType { get; }
        void Download(string filename);
        void Upload(string filename);
        Stream GetReadStream();
    }
}
