namespace PaymentGateway {
  /// <summary>The Adler-32 checksum that closes a zlib stream (RFC 1950).</summary>
  internal sealed class Deflater {
    private uint s1 = 1;
    private uint s2 = 0;

    /// <summary>Adds count bytes of data, from offset on, to the checksum.</summary>
    public void Update(byte[] data, int offset, int count) {
      for (int i = offset; i < offset + count; i++) {
        s1 = (s1 + data[i]) % 65521;
        s2 = (s2 + s1) % 65521;
      }
    }

    /// <summary>The checksum so far, most significant byte first.</summary>
    public byte[] GetChecksumBytes() {
      uint value = (s2 << 16) | s1;
      return new byte[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value };
    }
  }
}
