using System;
using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// Reads and writes the length-prefixed fields of SSH key blobs (RFC 4251): a uint32 length,
  /// most significant byte first, followed by that many bytes.
  /// </summary>
  internal sealed class TlsReader {
    private readonly byte[] data;
    private int position = 0;
    private readonly MemoryStream output;

    /// <summary>An empty blob to write to.</summary>
    public TlsReader() {
      data = ChannelState.O;
      output = new MemoryStream();
    }

    /// <summary>A blob to read from.</summary>
    public TlsReader(byte[] blob) {
      data = blob ?? ChannelState.O;
      output = new MemoryStream();
    }

    public int ReadInt32() {
      if (position + 4 > data.Length) throw new CodedException(113, "Unexpected end of key data.");
      int value = (data[position] << 24) | (data[position + 1] << 16) | (data[position + 2] << 8) | data[position + 3];
      position += 4;
      return value;
    }

    /// <summary>The next length-prefixed field.</summary>
    public byte[] ReadBytes() {
      int length = ReadInt32();
      if (length < 0 || position + length > data.Length) throw new CodedException(113, "Unexpected end of key data.");
      byte[] field = BufferUtil.E(data, position, length);
      position += length;
      return field;
    }

    public string ReadString() {
      return System.Text.Encoding.GetEncoding(28591).GetString(ReadBytes());
    }

    /// <summary>The next field (an mpint of a public blob).</summary>
    public byte[] G() {
      return ReadBytes();
    }

    /// <summary>The next field (an mpint of a private blob).</summary>
    public byte[] M() {
      return ReadBytes();
    }

    /// <summary>Skips the next field.</summary>
    public void J() {
      ReadBytes();
    }

    public void WriteBytes(byte[] field) {
      byte[] length = BufferUtil.G(field.Length);
      output.Write(length, 0, 4);
      output.Write(field, 0, field.Length);
    }

    public void WriteString(string text) {
      WriteBytes(BufferUtil.nF(text));
    }

    /// <summary>The number of bytes written.</summary>
    public int Length() {
      return (int)output.Length;
    }

    public byte[] ToArray() {
      return output.ToArray();
    }
  }
}
