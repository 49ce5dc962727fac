// Stands in for nsoftware.Sys.Internal.Public.SSLSockFilter: the SChannel handshake, record and alert calls. Windows
// SChannel is not available on this system: every SChannel call fails; the buffer accessors read the stand-in SecBuffer.
using System;

namespace nsoftware.Sys.Internal.Public {
  public static class SSLSockFilter {
    private const string NotAvailable = "Windows SChannel is not available on this system.";

    public static int InitalizeSecurityContext(SecHandle credentials, string hostName, uint flags, ref uint attributes, ref ulong expiry, ref SecHandle context, byte[] alpn, uint alpnLength, ref SecBuffer output) {
      throw new NSSystemException(NotAvailable);
    }

    public static int GetSecurityContext(byte[] data, SecBuffer[] input, uint flags, SecHandle credentials, bool server, int offset, int length, ref SecBuffer output, ref SecHandle context, ref uint attributes, ref ulong expiry) {
      throw new NSSystemException(NotAvailable);
    }

    public static int Encrypt(byte[] buffer, int headerLength, int trailerLength, int dataLength, SecHandle context) {
      throw new NSSystemException(NotAvailable);
    }

    public static int DecryptData(SecBuffer[] buffers, SecHandle context, byte[] data, int length, int offset) {
      throw new NSSystemException(NotAvailable);
    }

    public static void LocateData(byte[] data, SecBuffer[] buffers, ref int length, ref int offset) {
      throw new NSSystemException(NotAvailable);
    }

    public static void SaveExtra(byte[] data, SecBuffer[] buffers, ref int offset) {
      throw new NSSystemException(NotAvailable);
    }

    public static int QueryContextAttributes(SecHandle context, ref IntPtr certContext) {
      throw new NSSystemException(NotAvailable);
    }

    public static int QueryContextAttributes(SecHandle context, ref SecPkgContext_StreamSizes sizes) {
      throw new NSSystemException(NotAvailable);
    }

    public static int QueryContextAttributes(SecHandle context, ref SecPkgContext_ConnectionInfo info) {
      throw new NSSystemException(NotAvailable);
    }

    public static bool VerifyCertificateChainPolicy(string serverName, IntPtr chainContext, uint authType, int verification, ref CERT_CHAIN_POLICY_STATUS status) {
      throw new NSSystemException(NotAvailable);
    }

    public static int ApplyControlToken(ref SecBuffer token, ref SecHandle context) {
      throw new NSSystemException(NotAvailable);
    }

    public static int BuildAlertMessage(ref SecBuffer alert, SecHandle credentials, SecHandle context, uint flags, bool server, bool fatal, uint code) {
      throw new NSSystemException(NotAvailable);
    }

    /// <summary>The native pointer of a buffer.</summary>
    public static IntPtr GetPVBuffer(SecBuffer buffer) {
      return buffer.pvBuffer;
    }

    /// <summary>The bytes of a buffer.</summary>
    public static byte[] GetBuffer(SecBuffer buffer) {
      if (buffer.pvBuffer == IntPtr.Zero || buffer.cbBuffer == 0) return new byte[0];
      byte[] data = new byte[buffer.cbBuffer];
      System.Runtime.InteropServices.Marshal.Copy(buffer.pvBuffer, data, 0, data.Length);
      return data;
    }

    /// <summary>
    /// The body is empty in this stub, so the buffer's native memory is never released; the SSPI
    /// FreeContextBuffer call that this mirrors frees memory the security package allocated.
    /// </summary>
    public static void FreeContextBuffer(SecBuffer buffer) {
    }
  }
}
