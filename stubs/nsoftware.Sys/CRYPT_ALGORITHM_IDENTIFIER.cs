// Stands in for nsoftware.Sys.Internal.Public.CRYPT_ALGORITHM_IDENTIFIER: an algorithm OID and its parameters.
using System;

namespace nsoftware.Sys.Internal.Public {
  public struct CRYPT_ALGORITHM_IDENTIFIER {
    public IntPtr pszObjId;
    public CRYPT_BLOB Parameters;
  }
}
