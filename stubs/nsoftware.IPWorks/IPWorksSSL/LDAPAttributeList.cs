// Stands in for nsoftware IP*Works' LDAPAttributeList: the attributes of an LDAP entry.
using System.Collections.Generic;

namespace nsoftware.IPWorksSSL
{
    public class LDAPAttributeList : List<LDAPAttribute>
    {
    }
}
