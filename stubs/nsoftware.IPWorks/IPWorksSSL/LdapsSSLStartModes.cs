// Stands in for nsoftware IP*Works SSL's LdapsSSLStartModes enumeration.
namespace nsoftware.IPWorksSSL
{
    public enum LdapsSSLStartModes
    {
        sslAutomatic, sslImplicit, sslExplicit, sslNone
    }
}
