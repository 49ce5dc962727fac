// Stands in for nsoftware.Sys.Internal.Public.CertLib: SChannel credentials and CryptoAPI certificate contexts. Windows
// SChannel is not available on this system, so acquiring credentials fails and no certificate context exists to read.
using System;

namespace nsoftware.Sys.Internal.Public {
  public static class CertLib {
    private const string NotAvailable = "Windows SChannel is not available on this system.";

    public static SecHandle AcquireCredentials(int protocol, bool isClient, bool validateCert, bool requireRevocationCheck, int credentialOptions, string certStore, string certSubject, IntPtr certStoreHandle, object reserved) {
      throw new NSSystemException(NotAvailable);
    }

    public static byte[] GetDEREncoded(IntPtr certContext) {
      throw new NSSystemException(NotAvailable);
    }

    public static string GetSubject(IntPtr certContext) {
      throw new NSSystemException(NotAvailable);
    }

    public static string GetIssuer(IntPtr certContext) {
      throw new NSSystemException(NotAvailable);
    }
  }
}
