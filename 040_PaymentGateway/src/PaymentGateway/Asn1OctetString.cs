/*
 * OCTET STRING (tag 4). The second constructor uses the passed array itself as content, so later
 * changes to that array show up in the encoding.
 */
using System;

namespace PaymentGateway {
  internal class Asn1OctetString : Asn1Object {
    public Asn1OctetString() {
      tag = 4;
    }

    public Asn1OctetString(Byte[] value) {
      tag = 4;
      content = value;
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteTaggedBytes(content, tag);
    }
  }
}
