namespace PaymentGateway {
  /// <summary>
  /// Holds the DSA prime, subprime, generator and public value as passed, in constructor order.
  /// </summary>
  internal sealed class DsaPublicKeySpec : DsaKeySpec {
    private Asn1Integer prime = null;
    private Asn1Integer subPrime = null;
    private Asn1Integer generator = null;
    private Asn1Integer publicValue = null;

    public DsaPublicKeySpec(Asn1Integer prime, Asn1Integer subPrime, Asn1Integer generator, Asn1Integer publicValue) {
      this.prime = prime;
      this.subPrime = subPrime;
      this.generator = generator;
      this.publicValue = publicValue;
    }

    public Asn1Integer Prime() {
      return prime;
    }

    public Asn1Integer SubPrime() {
      return subPrime;
    }

    public Asn1Integer Generator() {
      return generator;
    }

    public Asn1Integer PublicValue() {
      return publicValue;
    }
  }
}
