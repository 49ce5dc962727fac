namespace PaymentGateway {
  /// <summary>
  /// Holds the DSA prime, subprime, generator and private value as passed, in constructor order.
  /// </summary>
  internal sealed class DsaPrivateKeySpec : DsaKeySpec {
    private global::Asn1Integer prime = null;
    private global::Asn1Integer subPrime = null;
    private global::Asn1Integer generator = null;
    private global::Asn1Integer privateValue = null;

    public DsaPrivateKeySpec(global::Asn1Integer prime, global::Asn1Integer subPrime, global::Asn1Integer generator, global::Asn1Integer privateValue) {
      this.prime = prime;
      this.subPrime = subPrime;
      this.generator = generator;
      this.privateValue = privateValue;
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

    public global::Asn1Integer PrivateValue() {
      return privateValue;
    }
  }
}
