/*
 * Input for DsaKeyEncoder.EncodePublicKey, which accepts only this type. Values are stored as
 * given with no checks, so a null argument only shows up later, when GetBytes calls ToByteArray on
 * it.
 */
namespace PaymentGateway {
  /// <summary>
  /// Holds the DSA public value, prime, subprime and generator as passed, in constructor order.
  /// </summary>
  internal sealed class DsaPublicKeySpec : DsaKeySpec {
    private global::Asn1Integer publicValue = null;
    private global::Asn1Integer prime = null;
    private global::Asn1Integer subPrime = null;
    private global::Asn1Integer generator = null;

    public DsaPublicKeySpec(global::Asn1Integer publicValue, global::Asn1Integer prime, global::Asn1Integer subPrime, global::Asn1Integer generator) {
      this.publicValue = publicValue;
      this.prime = prime;
      this.subPrime = subPrime;
      this.generator = generator;
    }

    public global::Asn1Integer PublicValue() {
      return publicValue;
    }

    public global::Asn1Integer Prime() {
      return prime;
    }

    public global::Asn1Integer SubPrime() {
      return subPrime;
    }

    public global::Asn1Integer Generator() {
      return generator;
    }
  }
}
