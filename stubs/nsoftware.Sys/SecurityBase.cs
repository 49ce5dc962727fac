// Stands in for nsoftware.Sys.Internal.Public.SecurityBase: SSPI handle release. No SSPI handle is ever made here
// (CertLib.AcquireCredentials fails), so there is nothing to free.
namespace nsoftware.Sys.Internal.Public {
  public static class SecurityBase {
    public static void FreeCredentialsHandle(SecHandle handle) {
    }
  }
}
