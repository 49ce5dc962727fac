// Stands in for nsoftware IP*Works' LDAPAttribute: one attribute value of an LDAP entry.
namespace nsoftware.IPWorks
{
    public class LDAPAttribute
    {
        public LDAPAttribute(string attributeType, string value) { AttributeType = attributeType; Value = value; }
        public string AttributeType { get; set; }
        public string Value { get; set; }
    }
}
