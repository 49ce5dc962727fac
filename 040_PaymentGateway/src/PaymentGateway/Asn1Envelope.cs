/*
 * Writes EncryptedContentInfo in field order: content type, then algorithm, then the optional
 * encrypted content, which is written only when flagged. Decoding can resume across calls, and
 * contentChecked makes the presence test run only once.
 */
namespace PaymentGateway {
  /// <summary>
  /// EncryptedContentInfo: SEQUENCE { contentType OBJECT IDENTIFIER, contentEncryptionAlgorithm
  /// AlgorithmIdentifier, encryptedContent [0] IMPLICIT OCTET STRING OPTIONAL }.
  /// </summary>
  internal sealed class Asn1Envelope : Asn1Object {
    internal Asn1ObjectIdentifier ContentOid = new Asn1ObjectIdentifier();
    internal AlgorithmIdentifier EncryptionAlgorithm = new AlgorithmIdentifier();
    internal Asn1OctetString EncryptedContent = new Asn1OctetString();
    private bool contentChecked = false;

    public Asn1Envelope() {
      tag = 48;
      // Tag 128 is context-specific [0]; it replaces the OCTET STRING tag, as IMPLICIT tagging
      // requires.
      EncryptedContent.SetTag(128);
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      ContentOid.WriteContents(encoder);
      EncryptionAlgorithm.WriteContents(encoder);
      if (EncryptedContent.IsFlagged()) EncryptedContent.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      offset = ContentOid.Decode(data, offset);
      if (!ContentOid.complete) return offset;
      offset = EncryptionAlgorithm.Decode(data, offset);
      if (!EncryptionAlgorithm.complete) return offset;
      if (!contentChecked) {
        if (offset >= data.Length) return offset;
        // Masking with 223 clears the constructed bit 0x20, so both 0x80 and 0xA0 count as
        // present. Any other byte leaves the content out, such as a zero that starts an
        // end-of-contents mark.
        EncryptedContent.SetFlagged((ReadByte(data, offset) & 223) == 128);
        contentChecked = true;
      }
      if (EncryptedContent.IsFlagged()) {
        offset = EncryptedContent.Decode(data, offset);
        if (!EncryptedContent.complete) return offset;
      }
      return DecodeEndOfContents(data, offset);
    }
  }
}
