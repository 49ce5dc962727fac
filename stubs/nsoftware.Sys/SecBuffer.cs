// Stands in for nsoftware.Sys.Internal.Public.SecBuffer: an SSPI buffer (size, type and native pointer).
using System;

namespace nsoftware.Sys.Internal.Public {
  public struct SecBuffer {
    public uint cbBuffer;
    public uint BufferType;
    public IntPtr pvBuffer;
  }
}
