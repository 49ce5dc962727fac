/*
 * Two integers stored as given. RsaKeyEncoder accepts any PairKeySpec as a private key and reads
 * Left and Right from it.
 */
namespace PaymentGateway {
  internal class PairKeySpec : DsaKeySpec {
    private global::Asn1Integer left = null;
    private global::Asn1Integer right = null;

    public PairKeySpec(global::Asn1Integer left, global::Asn1Integer right) {
      this.left = left;
      this.right = right;
    }

    public global::Asn1Integer Left() {
      return left;
    }

    public global::Asn1Integer Right() {
      return right;
    }
  }
}
