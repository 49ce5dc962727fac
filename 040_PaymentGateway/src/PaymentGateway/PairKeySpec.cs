namespace PaymentGateway {
  /// <summary>
  /// Two-value key spec; the RSA encoder reads it as a short private key, with Left as the first
  /// value and Right as the second.
  /// </summary>
  internal class PairKeySpec : DsaKeySpec {
    private Asn1Integer left = null;
    private Asn1Integer right = null;

    public PairKeySpec(Asn1Integer left, Asn1Integer right) {
      this.left = left;
      this.right = right;
    }

    public Asn1Integer Left() {
      return left;
    }

    public Asn1Integer Right() {
      return right;
    }
  }
}
