using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// Builds a native (little-endian) structure for the Windows security calls, such as the ALPN
  /// list SecureChannel hands to SChannel: AppendByte a byte, AppendInt16 a 16-bit and AppendInt32
  /// a 32-bit number, AppendBytes bytes; ToArray() gives the result.
  /// </summary>
  internal sealed class ByteBuilder {
    private readonly MemoryStream data = new MemoryStream();

    public void AppendByte(byte value) {
      data.WriteByte(value);
    }

    public void AppendInt16(int value) {
      data.WriteByte((byte)value);
      data.WriteByte((byte)(value >> 8));
    }

    public void AppendInt32(int value) {
      AppendInt16(value);
      AppendInt16(value >> 16);
    }

    public void AppendBytes(byte[] bytes) {
      data.Write(bytes, 0, bytes.Length);
    }

    public byte[] ToArray() {
      return data.ToArray();
    }
  }
}
