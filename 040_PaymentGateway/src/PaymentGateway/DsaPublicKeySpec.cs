namespace PaymentGateway {
  /// <summary>
  /// Holds the DSA prime, subprime, generator and public value as passed, in constructor order.
  /// </summary>
  internal sealed class DsaPublicKeySpec : DsaKeySpec {
    private global::Asn1Integer prime = null;
    private global::Asn1Integer subPrime = null;
    private global::Asn1Integer generator = null;
    private global::Asn1Integer publicValue = null;

    public DsaPublicKeySpec(global::Asn1Integer prime, global::Asn1Integer subPrime, global::Asn1Integer generator, global::Asn1Integer publicValue) {
      this.prime = prime;
      this.subPrime = subPrime;
      this.generator = generator;
      this.publicValue = publicValue;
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

    public global::Asn1Integer PublicValue() {
      return publicValue;
    }
  }
}
