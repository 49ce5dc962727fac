using System;
using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// Reads and writes the length-prefixed fields of SSH key blobs (RFC 4251): a uint32 length,
  /// most significant byte first, followed by that many bytes. Also reads TLS records (StartRecord: the
  /// record, ReadUInt8/ReadUInt16/ReadUInt24: 8/16/24-bit numbers, Skip) and writes TLS handshake fields (WriteUInt16: a 16-bit
  /// length, WriteRaw: raw bytes).
  /// </summary>
  internal sealed class TlsReader {
    private byte[] data;
    private int position = 0;
    private readonly MemoryStream output;

    /// <summary>An empty blob to write to.</summary>
    public TlsReader() {
      data = ChannelState.EmptyBytes;
      output = new MemoryStream();
    }

    /// <summary>A blob to read from.</summary>
    public TlsReader(byte[] blob) {
      data = blob ?? ChannelState.EmptyBytes;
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
      byte[] field = BufferUtil.CopyRange(data, position, length);
      position += length;
      return field;
    }

    public string ReadString() {
      return System.Text.Encoding.GetEncoding(28591).GetString(ReadBytes());
    }

    /// <summary>Skips the next field.</summary>
    public void SkipBytes() {
      ReadBytes();
    }

    public void WriteBytes(byte[] field) {
      byte[] length = BufferUtil.IntToBytes(field.Length);
      output.Write(length, 0, 4);
      output.Write(field, 0, field.Length);
    }

    public void WriteString(string text) {
      WriteBytes(BufferUtil.ToLatin1Bytes(text));
    }

    /// <summary>Starts reading a TLS record from its first byte.</summary>
    public void StartRecord(byte[] record) {
      data = record ?? ChannelState.EmptyBytes;
      position = 0;
    }

    /// <summary>Reads one byte.</summary>
    public int ReadUInt8() {
      return (int)ReadNumber(1);
    }

    /// <summary>Reads a 16-bit number, most significant byte first.</summary>
    public int ReadUInt16() {
      return (int)ReadNumber(2);
    }

    /// <summary>Reads a 24-bit number (a handshake message length).</summary>
    public int ReadUInt24() {
      return (int)ReadNumber(3);
    }

    /// <summary>Skips count bytes.</summary>
    public void Skip(int count) {
      if (count < 0 || position + count > data.Length) throw new CodedException(113, "Unexpected end of record.");
      position += count;
    }

    private long ReadNumber(int size) {
      if (position + size > data.Length) throw new CodedException(113, "Unexpected end of record.");
      long value = 0;
      for (int i = 0; i < size; i++) value = (value << 8) | data[position++];
      return value;
    }

    /// <summary>Writes a 16-bit length or number, most significant byte first (TLS).</summary>
    public void WriteUInt16(int value) {
      output.WriteByte((byte)(value >> 8));
      output.WriteByte((byte)value);
    }

    /// <summary>Writes count bytes of data from offset, with no length prefix.</summary>
    public void WriteRaw(byte[] data, int offset, int count) {
      output.Write(data, offset, count);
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
