using System.IO;

namespace PaymentGateway {
  /// <summary>
  /// Collects the compressed bit stream of a deflate block: bits go in least significant first
  /// (RFC 1951); whole bytes wait until the compressor copies them out.
  /// </summary>
  internal sealed class BitWriter {
    private MemoryStream pending = new MemoryStream();
    private int readPosition = 0;
    private uint bits = 0;
    private int bitCount = 0;

    /// <summary>Writes the low count bits of value.</summary>
    public void WriteBits(int value, int count) {
      bits |= (uint)(value & ((1 << count) - 1)) << bitCount;
      bitCount += count;
      while (bitCount >= 8) {
        pending.WriteByte((byte)bits);
        bits >>= 8;
        bitCount -= 8;
      }
    }

    /// <summary>Pads the last partial byte with zero bits so it can be copied out.</summary>
    public void FlushBits() {
      if (bitCount > 0) {
        pending.WriteByte((byte)bits);
        bits = 0;
        bitCount = 0;
      }
    }

    /// <summary>Whether every whole byte has been copied out.</summary>
    public bool IsEmpty() {
      return readPosition >= pending.Length;
    }

    /// <summary>Copies up to length waiting bytes into output; returns how many.</summary>
    public int Read(byte[] output, int offset, int length) {
      byte[] all = pending.GetBuffer();
      int count = (int)System.Math.Min(length, pending.Length - readPosition);
      System.Array.Copy(all, readPosition, output, offset, count);
      readPosition += count;
      if (readPosition == pending.Length) {
        pending.SetLength(0);
        readPosition = 0;
      }
      return count;
    }
  }
}
