// Stands in for nsoftware IP*Works SSL's OauthClientProfiles enumeration (cpWeb is the older name of the web-server profile).
namespace nsoftware.IPWorksSSL
{
    public enum OauthClientProfiles
    {
        cfApplication, cfWebServer, cfDevice, cfMobile, cfBrowser, cfJWT, cpWeb = cfWebServer, cpWebServer = cfWebServer
    }
}
