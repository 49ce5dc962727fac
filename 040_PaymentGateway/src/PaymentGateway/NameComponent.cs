/*
 * Encodes a relative distinguished name as a SET: each child must be an AttributeTypeValue, their
 * contents go into a separate encoder, and that encoder is written to the output as one tagged
 * block.
 */
namespace PaymentGateway {
  /// <summary>Relative distinguished name: SET OF AttributeTypeValue.</summary>
  internal sealed class NameComponent : Asn1Constructed {
    public NameComponent() {
      // 49 is 0x31, the universal SET tag with the constructed bit set.
      tag = 49;
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      for (int index = 0; index < children.Size(); index++) {
        if (!(children.ItemAt(index) is AttributeTypeValue)) {
          throw new CodedException(222, "Type validation error in RelativeDistinguishedName.");
        }
        ((AttributeTypeValue)children.ItemAt(index)).WriteContents(encoder);
      }
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override Asn1Object CreateChild() {
      return new AttributeTypeValue();
    }
  }
}
