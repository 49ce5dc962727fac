/*
 * INTEGER (tag 2) kept as raw content bytes, so the four-byte limit of Asn1Integer does not apply.
 */
namespace PaymentGateway {
  internal class Asn1RawInteger : Asn1Object {
    public Asn1RawInteger() {
      tag = 2;
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteTaggedBytes(content, tag);
    }
  }
}
