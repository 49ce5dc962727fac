namespace PaymentGateway {
  /// <summary>The Adler-32 checksum that closes a zlib stream (RFC 1950).</summary>
  internal sealed class Deflater {
    private uint a = 1;
    private uint b = 0;

    /// <summary>Adds count bytes of data, from offset on, to the checksum.</summary>
    public void C(byte[] data, int offset, int count) {
      for (int i = offset; i < offset + count; i++) {
        a = (a + data[i]) % 65521;
        b = (b + a) % 65521;
      }
    }

    /// <summary>The checksum so far, most significant byte first.</summary>
    public byte[] nX() {
      uint value = (b << 16) | a;
      return new byte[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value };
    }
  }
}
