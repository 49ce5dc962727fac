// Stands in for nsoftware.Sys.Internal.Public.CRYPT_BLOB: the CryptoAPI byte blob (length and pointer).
using System;

namespace nsoftware.Sys.Internal.Public {
  public struct CRYPT_BLOB {
    public uint cbData;
    public IntPtr pbData;
  }
}
