namespace PaymentGateway {
  /// <summary>
  /// Holds the DSA prime, subprime, generator and private value as passed, in constructor order.
  /// </summary>
  internal sealed class DsaPrivateKeySpec : DsaKeySpec {
    private Asn1Integer prime = null;
    private Asn1Integer subPrime = null;
    private Asn1Integer generator = null;
    private Asn1Integer privateValue = null;

    public DsaPrivateKeySpec(Asn1Integer prime, Asn1Integer subPrime, Asn1Integer generator, Asn1Integer privateValue) {
      this.prime = prime;
      this.subPrime = subPrime;
      this.generator = generator;
      this.privateValue = privateValue;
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

    public Asn1Integer PrivateValue() {
      return privateValue;
    }
  }
}
