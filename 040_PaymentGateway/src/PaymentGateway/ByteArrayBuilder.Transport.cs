namespace PaymentGateway {
  internal sealed partial class ByteArrayBuilder {
    /// <summary>Appends count bytes of data from offset (Compressor).</summary>
    internal ByteArrayBuilder AppendBytes(byte[] data, int offset, int count) {
      return AppendRange(data, offset, offset + count);
    }
  }
}
