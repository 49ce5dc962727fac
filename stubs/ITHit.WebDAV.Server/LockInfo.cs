// Stands in for ITHit's LockInfo (WebDAV server engine): one lock, kept by the items in XML, so a plain serializable class.
namespace ITHit.WebDAV.Server
{
    public class LockInfo
    {
        public string Token { get; set; }
        public bool Shared { get; set; }
        public bool Deep { get; set; }
        /// <summary>Seconds; -1 means infinite.</summary>
        public long Timeout { get; set; }
        public string Owner { get; set; }
    }
}
