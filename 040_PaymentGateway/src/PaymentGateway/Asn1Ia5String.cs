/*
 * IA5String (universal tag 22), encoded as raw content bytes in the same way as an octet string.
 */
namespace PaymentGateway {
  internal sealed class Asn1Ia5String : Asn1OctetString {
    public Asn1Ia5String(): base() {
      tag = 22;
    }
  }
}
