// Stands in for ITHit's Property (WebDAV client): a named property value of an item.
namespace ITHit.WebDAV.Client
{
    public class Property
    {
        public Property(PropertyName name, string value) { Name = name; StringValue = value; }
        public PropertyName Name { get; }
        public string StringValue { get; }
    }
}
