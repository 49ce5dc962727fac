namespace PaymentGateway {
  /// <summary>HMAC-SHA256 (the TLS 1.2 PRF).</summary>
  internal sealed class HmacSha256 : HmacBase {
    public HmacSha256(byte[] key) : base("SHA256", key) {
    }
  }
}
