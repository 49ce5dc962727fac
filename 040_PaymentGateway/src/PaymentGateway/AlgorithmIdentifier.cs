/*
 * Writes an AlgorithmIdentifier as the OID followed by the parameters, which appear only when
 * flagged. Decoding reads the OID, decides once whether parameters follow, and then reads them as
 * a generic record. Each step returns early until its part is complete, so decoding can resume
 * across calls. parametersChecked stops the presence test from running a second time.
 */
namespace PaymentGateway {
  /// <summary>
  /// SEQUENCE { algorithm OBJECT IDENTIFIER, parameters ANY OPTIONAL }. The parameters start as
  /// NULL and are left out when unflagged; decoded parameters keep the tag and content read.
  /// </summary>
  internal class AlgorithmIdentifier : Asn1Object {
    internal Asn1ObjectIdentifier algorithm = new Asn1ObjectIdentifier();
    internal Asn1Object Parameters = new Asn1Object();
    private bool parametersChecked = false;

    internal Asn1ObjectIdentifier Algorithm { get => algorithm; set => algorithm = value; }

    public AlgorithmIdentifier() {
      tag = 48;
    }

    public override void WriteContents(Asn1Reader output) {
      Asn1Reader encoder = new Asn1Reader();
      algorithm.WriteContents(encoder);
      if (Parameters != null && Parameters.IsFlagged()) Parameters.WriteContents(encoder);
      encoder.SetTagNumber(tag);
      output.WriteEncoded(encoder.BuildEncodedBlock());
    }

    protected internal override int DecodeContent(byte[] data, int offset) {
      offset = algorithm.Decode(data, offset);
      if (!algorithm.complete) return offset;
      if (!parametersChecked) {
        // With indefinite length, two zero bytes right after the OID are the end-of-contents mark,
        // so the parameters are absent; the test waits until both bytes are available.
        if (indefinite) {
          if (offset + 1 >= data.Length) return offset;
          if (ReadByte(data, offset) == 0 && ReadByte(data, offset + 1) == 0) Parameters.SetFlagged(false);
        } else if (algorithm.headerSize + algorithm.contentLength >= contentLength) {
          Parameters.SetFlagged(false);
        }
        if (Parameters.IsFlagged()) {
          Parameters = new Asn1Object();
          Parameters.SetDefiniteLength(false);
        }
        parametersChecked = true;
      }
      if (Parameters.IsFlagged()) {
        offset = Parameters.Decode(data, offset);
        if (!Parameters.complete) return offset;
        Parameters.SetTagFromHeader();
      }
      return DecodeEndOfContents(data, offset);
    }
  }
}
