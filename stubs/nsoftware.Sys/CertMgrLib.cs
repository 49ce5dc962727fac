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

    public static IntPtr GetChainContext(IntPtr certificate, int flags) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static IntPtr GetChain(IntPtr chainContext) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static int GetChainCount(IntPtr chainContext) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static IntPtr GetChainElem(IntPtr chain) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static int GetChainElemCount(IntPtr chain) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static IntPtr GetCertContext(IntPtr chainElement) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static IntPtr GetNextChainElem(IntPtr chainElement) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }

    public static IntPtr GetNextChain(IntPtr chain) {
      throw new NSSystemException("The Windows certificate chain engine is not available.");
    }
  }
}
