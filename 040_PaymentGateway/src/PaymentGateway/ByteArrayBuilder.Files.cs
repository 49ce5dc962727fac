namespace PaymentGateway {
  /// <summary>The names SymbolTable (check images under CheckDetail) calls the byte buffer by.</summary>
  internal sealed partial class ByteArrayBuilder {
    /// <summary>Replaces the content with data.</summary>
    internal int H(byte[] data) {
      Reset();
      if (data != null) Append(data);
      return 0;
    }

    internal byte[] M() {
      return ToArray();
    }

    internal int F() {
      return GetLength();
    }

    internal void s() {
      Reset();
    }
  }
}
