namespace PaymentGateway {
  /// <summary>The CRC-32 of ZIP (polynomial 0xEDB88320), one byte at a time.</summary>
  internal static class Crc32 {
    private static readonly uint[] table = BuildTable();

    private static uint[] BuildTable() {
      uint[] result = new uint[256];
      for (uint n = 0; n < 256; n++) {
        uint c = n;
        for (int k = 0; k < 8; k++) c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1;
        result[n] = c;
      }
      return result;
    }

    /// <summary>The running CRC after adding one byte.</summary>
    public static uint Update(uint crc, byte b) {
      return table[(crc ^ b) & 0xFF] ^ (crc >> 8);
    }
  }
}
