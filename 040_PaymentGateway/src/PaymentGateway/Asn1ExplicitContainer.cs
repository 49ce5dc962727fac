namespace PaymentGateway {
  /// <summary>
  /// Explicit context tag (for example [0] = 160) around one inner record. DecodeWith picks the inner
  /// record to decode into; with no inner record the content is kept as read.
  /// </summary>
  internal sealed class Asn1ExplicitContainer : Asn1Object {
    internal Asn1Object wrapped = null;

    internal Asn1Object Inner { get => wrapped; set => wrapped = value; }

    public Asn1ExplicitContainer(int tagNumber) {
      tag = tagNumber;
    }

    /// <summary>Decodes with inner as the wrapped record, unless an earlier call already started it.</summary>
    public int DecodeWith(byte[] data, int offset, Asn1Object inner) {
      if (wrapped == null || !headerRead) wrapped = inner;
      return Decode(data, offset);
    }

    public override void WriteContents(Asn1Reader output) {
      if (wrapped == null) {
        base.WriteContents(output);
        return;
      }
      Asn1Reader encoder = new Asn1Reader();
      wrapped.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      if (wrapped == null) return base.DecodeContent(data, offset);
      offset = wrapped.Decode(data, offset);
      if (!wrapped.complete) return offset;
      return DecodeEndOfContents(data, offset);
    }
  }
}
