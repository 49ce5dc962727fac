// Stands in for nsoftware.Sys.Internal.Public.CERT_CONTEXT: the CryptoAPI certificate context layout.
using System;

namespace nsoftware.Sys.Internal.Public {
  public struct CERT_CONTEXT {
    public uint dwCertEncodingType;
    public IntPtr pbCertEncoded;
    public uint cbCertEncoded;
    public IntPtr pCertInfo;
    public IntPtr hCertStore;
  }
}
