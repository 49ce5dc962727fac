/*
 * Turns OBJECT IDENTIFIER content into dotted text after decoding, and writes that text back
 * through the writer's object-id routine. Id and Value are both aliases of oidText.
 */
using System;

namespace PaymentGateway {
  internal class Asn1ObjectIdentifier : Asn1Object {
    internal String oidText;
    internal String Id { get => oidText; set => oidText = value; }
    internal String Value { get => oidText; set => oidText = value; }

    public Asn1ObjectIdentifier() {
      tag = 6;
    }

    public override void WriteContents(Asn1Reader writer) {
      writer.WriteObjectIdText(oidText, tag);
    }

    protected internal override void OnDecoded() {
      oidText = FormatSubidentifiers(ParseSubidentifiers());
    }

    private Int32[] ParseSubidentifiers() {
      Int32 value;
      Int32 count = 1;
      // Slot 0 is left free so that the first encoded subidentifier can be split into two arcs at
      // the end. Because a count of 255 is refused, at most 254 encoded subidentifiers are read.
      Int32[] parts = new Int32[255];
      Int32 position, remaining, current;
      Int32[] result;
      Boolean check = !(contentLength == 0);
      if (!check) {
        throw new CodedException(446, "Error decoding.");
      }

      position = 0;
      remaining = contentLength;
      while (remaining > 0) {
        value = 0;

        do {
          current = content[position++] & 255;
          // Seven bits are shifted in per byte, so the top seven bits must be clear beforehand for
          // the value to stay within 32 bits.
          check = (value & 4261412864L) == 0L;
          if (!check) {
            throw new CodedException(446, "Error decoding: subidentifier too loong.");
          }

          value = (value << 7) + (current & -129);
          remaining--;
          check = !((current & 128) == 0);
        } while (check);
        check = !(count == 255);
        if (!check) {
          throw new CodedException(446, String.Concat("Error decoding: MaxObjID value (", 255, ") has been reached."));
        }

        parts[count++] = value;
      }

      result = new Int32[count];
      TimeHelper.SafeCopy(parts, 0, result, 0, count);
      // Example: content 2A 86 48 gives parts 42 and 840; 42 splits into 1 and 2, so the text is
      // 1.2.840.
      value = result[1];
      result[0] = value / 40;
      result[1] = value % 40;
      return result;
    }

    private static String FormatSubidentifiers(Int32[] ids) {
      System.Text.StringBuilder builder = new System.Text.StringBuilder();
      Int32 length = ids.Length;
      Int32 index = 0;
      while (index < length) {
        // Masking prints each arc as an unsigned 32-bit number, so -1 would appear as 4294967295.
        builder.Append(4294967295L & ids[index]);
        Boolean last = index >= length - 1;
        if (!last) {
          builder.Append('.');
        }

        index++;
      }

      return builder.ToString();
    }
  }
}
