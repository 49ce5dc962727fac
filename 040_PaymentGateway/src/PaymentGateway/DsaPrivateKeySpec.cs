/*
 * Input for DsaKeyEncoder.EncodePrivateKey, which requires this type and reads all four values
 * through the accessors. Nothing is checked or copied, so null arguments or shared Asn1Integer
 * objects pass straight into the encoding.
 */
namespace PaymentGateway {
  /// <summary>
  /// Holds the DSA private value, prime, subprime and generator as passed, in constructor order.
  /// </summary>
  internal sealed class DsaPrivateKeySpec : DsaKeySpec {
    private global::Asn1Integer privateValue = null;
    private global::Asn1Integer prime = null;
    private global::Asn1Integer subPrime = null;
    private global::Asn1Integer generator = null;

    public DsaPrivateKeySpec(global::Asn1Integer privateValue, global::Asn1Integer prime, global::Asn1Integer subPrime, global::Asn1Integer generator) {
      this.privateValue = privateValue;
      this.prime = prime;
      this.subPrime = subPrime;
      this.generator = generator;
    }

    public global::Asn1Integer PrivateValue() {
      return privateValue;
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
