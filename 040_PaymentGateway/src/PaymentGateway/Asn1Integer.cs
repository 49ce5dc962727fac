/*
 * Decodes and encodes a signed INTEGER of at most four content bytes, held as an Int32. The class
 * sits outside the namespace, so other files refer to it as global::Asn1Integer.
 */
using System;
using PaymentGateway;

  internal partial class Asn1Integer : Asn1Object {
    internal Int32 integerValue;
    internal Int32 IntValue { get => integerValue; set => integerValue = value; }

    public Asn1Integer(): base() {
      tag = 2;
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteTaggedInteger(integerValue, tag);
    }

    protected internal override void OnDecoded() {
      Int32 index;
      Boolean check = contentLength <= 4;
      if (!check) {
        throw new CodedException(446, "Error decoding.");
      }

      // Sign extension starts from -1 when the first byte's top bit is set, so content FF 7F gives
      // -1 and then -129, while 01 00 gives 1 and then 256.
      integerValue = (content[0] & 128) != 0 ? -1 : 0;
      index = 0;
      while (index < contentLength) {
        integerValue = integerValue << 8 | (content[index] & 255);
        index++;
      }
    }
  }
