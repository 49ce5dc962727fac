namespace PaymentGateway {
  /// <summary>SET OF ANY: each child keeps the tag and content it was read with.</summary>
  internal sealed class Asn1AnySet : Asn1Constructed {
    public Asn1AnySet() {
      tag = 49;
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      for (int index = 0; index < children.Size(); index++) {
        ((Asn1Object)children.ItemAt(index)).WriteContents(encoder);
      }
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override Asn1Object CreateChild() {
      return new Asn1Object();
    }
  }
}
