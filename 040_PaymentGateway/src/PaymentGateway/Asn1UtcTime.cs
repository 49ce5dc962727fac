/*
 * Holds a time as text. The tag check is off, so any tag is accepted and kept, and re-encoding
 * writes the text's bytes under the tag that was read. Text and TimeText are aliases of one field.
 */
using System;

namespace PaymentGateway {
  internal sealed class Asn1UtcTime : Asn1Object {
    internal String text = "";
    internal String Text { get => text; set => text = value; }
    internal String TimeText { get => text; set => text = value; }

    public Asn1UtcTime(): base() {
      tag = 23;
      SetDefiniteLength(false);
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteTaggedBytes(BufferUtil.ToBytes(text), tag);
    }

    protected internal override void OnDecoded() {
      text = BufferUtil.GetString(content);
      tag = rawTag;
    }
  }
}
