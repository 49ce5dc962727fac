namespace PaymentGateway {
  /// <summary>
  /// Explicit context tag (for example [0] = 160) around one inner record. J picks the inner
  /// record to decode into; with no inner record the content is kept as read.
  /// </summary>
  internal sealed class Asn1ExplicitContainer : Asn1Object {
    internal Asn1Object G = null;

    internal Asn1Object Inner { get => G; set => G = value; }
    internal Asn1Object Value { get => G; set => G = value; }

    public Asn1ExplicitContainer(int tagNumber) {
      tag = tagNumber;
    }

    /// <summary>Decodes with inner as the wrapped record, unless an earlier call already started it.</summary>
    public int J(byte[] data, int offset, Asn1Object inner) {
      if (G == null || !headerRead) G = inner;
      return Decode(data, offset);
    }

    public override void WriteContents(Asn1Reader output) {
      if (G == null) {
        base.WriteContents(output);
        return;
      }
      Asn1Reader encoder = new Asn1Reader();
      G.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      if (G == null) return base.DecodeContent(data, offset);
      offset = G.Decode(data, offset);
      if (!G.complete) return offset;
      return DecodeEndOfContents(data, offset);
    }
  }
}
