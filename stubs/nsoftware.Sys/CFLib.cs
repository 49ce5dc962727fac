// Stands in for nsoftware.Sys.Internal.Public.CFLib: the macOS CoreFoundation/Security trust calls. This machine has no
// CoreFoundation, so it reports itself unavailable and trust cannot be evaluated through it.
using System;

namespace nsoftware.Sys.Internal.Public {
  public static class CFLib {
    public static bool IsCFAvailable() {
      return false;
    }

    public static int ClientTrustEvaluate(byte[][] certificates) {
      throw new PlatformNotSupportedException("CoreFoundation trust evaluation is not available.");
    }
  }
}
