namespace PaymentGateway {
  /// <summary>HMAC-SHA1 (the PKCS#12 MAC).</summary>
  internal sealed class HmacSha1 : HmacBase {
    public HmacSha1(byte[] key) : base("SHA1", key) {
    }
  }
}
