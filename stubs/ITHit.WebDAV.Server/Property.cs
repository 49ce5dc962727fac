// Stands in for ITHit's Property (WebDAV server engine): a WebDAV property (name, namespace, value), kept by the items in XML.
namespace ITHit.WebDAV.Server
{
    public class Property
    {
        public Property() { }

        public Property(string name, string ns, string value)
        {
            Name = name;
            Namespace = ns;
            Value = value;
        }

        public string Name { get; set; }
        public string Namespace { get; set; }
        public string Value { get; set; }
    }
}
