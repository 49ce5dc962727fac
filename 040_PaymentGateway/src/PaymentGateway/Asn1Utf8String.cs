/*
 * UTF8String (universal tag 12), written as its raw content bytes without any conversion.
 */
namespace PaymentGateway {
  internal sealed class Asn1Utf8String : Asn1Object {
    public Asn1Utf8String(): base() {
      tag = 12;
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteTaggedBytes(content, tag);
    }
  }
}
