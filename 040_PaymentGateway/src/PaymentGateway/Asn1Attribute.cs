/*
 * Writes an attribute as its type OID followed by its value set, in that order. Decoding can
 * resume across calls and returns early while either part is incomplete.
 */
namespace PaymentGateway {
  /// <summary>Attribute: SEQUENCE { type OBJECT IDENTIFIER, values SET OF ANY } (PKCS#9/#12 bag attributes).</summary>
  internal class Asn1Attribute : Asn1Object {
    internal Asn1ObjectIdentifier AttributeType = new Asn1ObjectIdentifier();
    internal Asn1AnySet Values = new Asn1AnySet();

    public Asn1Attribute() {
      tag = 48;
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      AttributeType.WriteContents(encoder);
      Values.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      offset = AttributeType.Decode(data, offset);
      if (!AttributeType.complete) return offset;
      // Values is read only after AttributeType is complete, so a partial read resumes at the
      // correct field.
      offset = Values.Decode(data, offset);
      if (!Values.complete) return offset;
      return DecodeEndOfContents(data, offset);
    }
  }
}
