namespace PaymentGateway {
  /// <summary>
  /// Adds six further values to the pair. Left is hidden with new, so the result depends on the
  /// static type at the call site.
  /// </summary>
  internal sealed class ExtendedKeySpec : PairKeySpec {
    private Asn1Integer subPrime = null;
    private Asn1Integer generator = null;
    private Asn1Integer publicValue = null;
    private Asn1Integer privateValue = null;
    private Asn1Integer cofactor = null;
    private Asn1Integer extendedLeft = null;

    public ExtendedKeySpec(Asn1Integer left, Asn1Integer subPrime, Asn1Integer right, Asn1Integer generator, Asn1Integer publicValue, Asn1Integer privateValue, Asn1Integer cofactor, Asn1Integer extendedLeft): base(left, right) {
      this.subPrime = subPrime;
      this.generator = generator;
      this.publicValue = publicValue;
      this.privateValue = privateValue;
      this.cofactor = cofactor;
      this.extendedLeft = extendedLeft;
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

    public Asn1Integer PrivateValue() {
      return privateValue;
    }

    public Asn1Integer Cofactor() {
      return cofactor;
    }

    /// <summary>
    /// Returns extendedLeft, not the base left. Casting to PairKeySpec calls the base Left and gets
    /// the constructor's first argument instead.
    /// </summary>
    public new Asn1Integer Left() {
      return extendedLeft;
    }
  }
}
