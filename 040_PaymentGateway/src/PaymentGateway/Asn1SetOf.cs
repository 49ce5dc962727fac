namespace PaymentGateway {
  /// <summary>
  /// A distinguished name field (issuer, subject): reads and writes as its Name, the SEQUENCE OF
  /// relative distinguished names.
  /// </summary>
  internal sealed class Asn1SetOf : Asn1Object {
    internal DistinguishedNameList Name = new DistinguishedNameList();

    internal DistinguishedNameList Names { get => Name; set => Name = value; }

    public Asn1SetOf() {
      tag = 48;
    }

    public override void WriteContents(Asn1Reader output) {
      Name.WriteContents(output);
    }

    public override int Decode(byte[] data, int offset) {
      offset = Name.Decode(data, offset);
      headerSize = Name.headerSize;
      contentLength = Name.contentLength;
      complete = Name.complete;
      return offset;
    }
  }
}
