namespace PaymentGateway {
  internal sealed partial class ByteArrayBuilder {
    /// <summary>Appends count bytes of data from offset (Compressor).</summary>
    internal ByteArrayBuilder o(byte[] data, int offset, int count) {
      return AppendRange(data, offset, offset + count);
    }

    /// <summary>The content as a new array.</summary>
    internal byte[] D() {
      return ToArray();
    }
  }
}
