/*
 * A value with no type-specific handling: it keeps the raw content and the default tag 5 unless
 * the tag is changed.
 */
namespace PaymentGateway {
  internal class Asn1Generic : Asn1Object {
    public Asn1Generic(): base() {}
  }
}
