// Stands in for ITHit's PropertyName (WebDAV client): a property's local name and XML namespace.
namespace ITHit.WebDAV.Client
{
    public class PropertyName
    {
        public PropertyName(string name, string namespaceUri) { Name = name; NamespaceUri = namespaceUri; }
        public string Name { get; }
        public string NamespaceUri { get; }
    }
}
