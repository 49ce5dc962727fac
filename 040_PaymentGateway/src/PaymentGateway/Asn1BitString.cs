/*
 * Writes its content bytes as a BIT STRING (universal tag 3) through the writer's bit-string
 * routine.
 */
namespace PaymentGateway {
  internal sealed class Asn1BitString : Asn1Object {
    public Asn1BitString(): base() {
      tag = 3;
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteBitString(content, tag);
    }
  }
}
