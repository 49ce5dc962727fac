// Stands in for nsoftware.Sys.Internal.Public.SecHandle: an SSPI credentials or context handle (two pointer words).
using System;

namespace nsoftware.Sys.Internal.Public {
  public class SecHandle {
    public IntPtr dwLower;
    public IntPtr dwUpper;
  }
}
