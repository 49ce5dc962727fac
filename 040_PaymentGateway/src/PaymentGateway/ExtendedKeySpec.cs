/*
 * Extends PairKeySpec with six more integers. The constructor takes eight arguments in the order
 * left, subPrime, right, generator, publicValue, privateValue, cofactor, extendedLeft, and the
 * first and third go to the base pair. RsaKeyEncoder chooses its full private encoding when given
 * this type.
 */
namespace PaymentGateway {
  internal sealed class ExtendedKeySpec : PairKeySpec {
    private global::Asn1Integer subPrime = null;
    private global::Asn1Integer generator = null;
    private global::Asn1Integer publicValue = null;
    private global::Asn1Integer privateValue = null;
    private global::Asn1Integer cofactor = null;
    private global::Asn1Integer extendedLeft = null;

    public ExtendedKeySpec(global::Asn1Integer left, global::Asn1Integer subPrime, global::Asn1Integer right, global::Asn1Integer generator, global::Asn1Integer publicValue, global::Asn1Integer privateValue, global::Asn1Integer cofactor, global::Asn1Integer extendedLeft): base(left, right) {
      this.subPrime = subPrime;
      this.generator = generator;
      this.publicValue = publicValue;
      this.privateValue = privateValue;
      this.cofactor = cofactor;
      this.extendedLeft = extendedLeft;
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

    public global::Asn1Integer PrivateValue() {
      return privateValue;
    }

    public global::Asn1Integer Cofactor() {
      return cofactor;
    }

    /// <summary>
    /// This hides the base Left rather than overriding it, so the result depends on the static
    /// type. Through an ExtendedKeySpec reference it returns the eighth constructor argument;
    /// through a PairKeySpec reference it returns the first.
    /// </summary>
    public new global::Asn1Integer Left() {
      return extendedLeft;
    }
  }
}
