using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// Builds a native (little-endian) structure for the Windows security calls, such as the ALPN
  /// list SecureChannel hands to SChannel: U a byte, K a 16-bit and s a 32-bit number, b bytes;
  /// w() gives the result.
  /// </summary>
  internal sealed class ByteBuilder {
    private readonly MemoryStream data = new MemoryStream();

    public void U(byte value) {
      data.WriteByte(value);
    }

    public void K(int value) {
      data.WriteByte((byte)value);
      data.WriteByte((byte)(value >> 8));
    }

    public void s(int value) {
      K(value);
      K(value >> 16);
    }

    public void b(byte[] bytes) {
      data.Write(bytes, 0, bytes.Length);
    }

    public byte[] w() {
      return data.ToArray();
    }
  }
}
