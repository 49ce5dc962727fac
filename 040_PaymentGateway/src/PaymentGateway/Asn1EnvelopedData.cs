namespace PaymentGateway {
  /// <summary>
  /// PKCS#7 EnvelopedData content (SEQUENCE). Its fields are not read here: the content is kept
  /// as read, and passed on to the writer when one is given.
  /// </summary>
  internal sealed class Asn1EnvelopedData : Asn1Object {
    private IBufferWriter bufferWriter;

    public Asn1EnvelopedData(IBufferWriter writer) {
      tag = 48;
      bufferWriter = writer;
    }

    protected internal override void OnDecoded() {
      if (bufferWriter != null) bufferWriter.WriteBuffer(content, 0, content.Length);
    }
  }
}
