// Stands in for nsoftware.Sys.Internal.Public.CSystemException: the last Windows API error, raised as an exception.
using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Public {
  public class CSystemException : Exception {
    public CSystemException() : base("System error " + Marshal.GetLastWin32Error() + ".") {
    }
  }
}
