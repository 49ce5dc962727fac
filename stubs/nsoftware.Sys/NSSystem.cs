// Stands in for nsoftware.Sys.Internal.Public.NSSystem: text for Windows API error codes.
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Public {
  public static class NSSystem {
    /// <summary>The text of the last Windows API error of this thread.</summary>
    public static string FormatLastError() {
      return new Win32Exception(Marshal.GetLastWin32Error()).Message;
    }

    /// <summary>The text of a Windows API / SSPI error code.</summary>
    public static string FormatMessage(int code) {
      return new Win32Exception(code).Message;
    }
  }
}
