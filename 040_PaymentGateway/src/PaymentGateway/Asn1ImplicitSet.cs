namespace PaymentGateway {
  /// <summary>Optional implicitly tagged SET (attributes); the owner sets the context tag, content is kept as read.</summary>
  internal sealed class Asn1ImplicitSet : Asn1Object {
    public Asn1ImplicitSet() {
      tag = 49;
    }
  }
}
