// Stands in for nsoftware.Sys.Internal.Public.CertMgrLib: certificate chain building through the Windows chain engine,
// which is absent here; asking for a chain fails as the native layer would.
using System;

namespace nsoftware.Sys.Internal.Public {
  public static class CertMgrLib {
    public static IntPtr GetChainContext(IntPtr certificate) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static CERT_TRUST_STATUS GetTrustStatus(IntPtr chain) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }
  }
}
