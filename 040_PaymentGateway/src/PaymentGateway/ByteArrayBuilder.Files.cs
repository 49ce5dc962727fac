namespace PaymentGateway {
  /// <summary>The names SymbolTable (check images under CheckDetail) calls the byte buffer by.</summary>
  internal sealed partial class ByteArrayBuilder {
    /// <summary>Replaces the content with data.</summary>
    internal int SetData(byte[] data) {
      Reset();
      if (data != null) Append(data);
      return 0;
    }
  }
}
