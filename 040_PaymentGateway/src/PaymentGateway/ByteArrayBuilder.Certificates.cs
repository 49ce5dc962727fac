namespace PaymentGateway {
  internal sealed partial class ByteArrayBuilder {
    /// <summary>Whether the two arrays hold the same bytes.</summary>
    internal static bool ArrayEquals(byte[] first, byte[] second) {
      return BufferUtil.ArrayEquals(first, second);
    }
  }
}
