// Stands in for ITHit's ItemType enumeration (WebDAV client).
namespace ITHit.WebDAV.Client
{
    public enum ItemType
    {
        Resource, Folder
    }
}
