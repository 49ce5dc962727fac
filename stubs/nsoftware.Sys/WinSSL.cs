// Stands in for nsoftware.Sys.Internal.Public.WinSSL: the Windows certificate-store calls (crypt32). There are no
// Windows system stores here, so enumeration lists none and reports failure.
using System;

namespace nsoftware.Sys.Internal.Public {
  public static class WinSSL {
    public delegate bool StoreEnumCallbackDelegate(IntPtr storeName, uint flags, IntPtr storeInfo, IntPtr reserved, IntPtr arg);

    public static bool CertEnumSystemStore(uint flags, IntPtr location, IntPtr arg, StoreEnumCallbackDelegate callback) {
      return false;
    }

    public static void CertFreeCertificateChain(IntPtr chain) {
    }

    public static void CertFreeCertificateContext(IntPtr certContext) {
    }

    /// <summary>Deletes an SChannel context (none is ever made here).</summary>
    public static void DeleteSecurityContext(SecHandle context) {
    }
  }
}
