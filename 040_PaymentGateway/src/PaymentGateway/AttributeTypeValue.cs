/*
 * Writes one attribute type and value pair as the OID followed by the value, and decodes them in
 * that order across resumable calls.
 */
namespace PaymentGateway {
  /// <summary>
  /// SEQUENCE { type OBJECT IDENTIFIER, value ANY }; the value keeps the string tag it was read
  /// with (PrintableString, IA5String, BMPString, ...).
  /// </summary>
  internal sealed class AttributeTypeValue : Asn1Object {
    internal Asn1ObjectIdentifier AttributeType = new Asn1ObjectIdentifier();
    internal Asn1Object AttributeValue = new Asn1Object();

    public AttributeTypeValue() {
      tag = 48;
      AttributeValue.SetDefiniteLength(false);
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      AttributeType.WriteContents(encoder);
      AttributeValue.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      offset = AttributeType.Decode(data, offset);
      if (!AttributeType.complete) return offset;
      offset = AttributeValue.Decode(data, offset);
      if (!AttributeValue.complete) return offset;
      // Keeps the tag read from the value's header, so re-encoding writes the same string type,
      // for example BMPString.
      AttributeValue.SetTagFromHeader();
      return DecodeEndOfContents(data, offset);
    }
  }
}
