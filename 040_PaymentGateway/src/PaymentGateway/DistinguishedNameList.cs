/*
 * Encodes an ASN.1 Name: WriteContents encodes each NameComponent child into a separate encoder,
 * then wraps the result under this object's tag and writes that block to the output.
 */
namespace PaymentGateway {
  /// <summary>Name: SEQUENCE OF relative distinguished names (NameComponent).</summary>
  internal sealed class DistinguishedNameList : Asn1Constructed {
    public DistinguishedNameList() {
      // 48 (0x30) is the constructed SEQUENCE tag.
      tag = 48;
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      for (int index = 0; index < children.Size(); index++) {
        // Any child of another type aborts the whole encoding with error 222 before anything
        // reaches the output.
        if (!(children.ItemAt(index) is NameComponent)) {
          throw new CodedException(222, "Type validation error in Name.");
        }
        ((NameComponent)children.ItemAt(index)).WriteContents(encoder);
      }
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override Asn1Object CreateChild() {
      return new NameComponent();
    }
  }
}
