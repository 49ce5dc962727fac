/*
 * Decodes a constructed value as a list of child objects, and can resume across calls. Each pass
 * either continues the last unfinished child or asks the subclass for a new one through
 * CreateChild. It returns early when the data runs out, so a later call with more bytes carries
 * on. A definite-length parent ends when its children's sizes add up to its content length; an
 * indefinite one ends on a 00 00 pair.
 */
using System;

namespace PaymentGateway {
  internal abstract class Asn1Constructed : Asn1Object {
    private Int32 consumedLength = 0;
    internal ObjectList children = new ObjectList();

    public Asn1Constructed(): base() {
      tag = 49;
    }

    public void AddChild(Asn1Object child) {
      children.Add(child);
    }

    public Int32 ChildCount() {
      return children.Size();
    }

    public Asn1Object GetChild(Int32 index) {
      return (Asn1Object)children.ItemAt(index);
    }

    public abstract override void WriteContents(Asn1Reader writer);

    protected internal override Int32 DecodeContent(Byte[] data, Int32 offset) {
      while (!complete) {
        Asn1Object child;
        Int32 count = children.Size();
        Boolean check = count <= 0 || GetChild(count - 1).complete;
        if (!check) {
          child = GetChild(count - 1);
        }
        else {
          child = CreateChild();
          children.Add(child);
        }

        // Turning the flag off skips the child's tag check in Decode, so any tag is accepted and
        // is then copied from the header.
        child.SetDefiniteLength(false);
        offset = child.Decode(data, offset);
        check = child.complete;
        if (!check) {
          return offset;
        }

        child.SetTagFromHeader();
        offset = SkipChild(child.headerSize + child.contentLength, data, offset);
      }

      return offset;
    }

    protected internal Int32 SkipChild(Int32 length, Byte[] data, Int32 offset) {
      consumedLength += length;
      // Indefinite parents finish only when the next two bytes are 00 00, and those bytes are
      // consumed. Definite parents finish once consumedLength reaches contentLength; for example,
      // children of 4 and 6 bytes complete a 10-byte parent.
      Boolean check = !indefinite;
      if (!check) {
        check = !(data.Length > offset + 1 && ReadByte(data, offset) == 0) || ReadByte(data, offset + 1) != 0;
        if (!check) {
          complete = true;
          offset += 2;
        }
      }
      else {
        check = consumedLength < contentLength;
        if (!check) {
          complete = true;
        }
      }

      return offset;
    }

    protected internal abstract Asn1Object CreateChild();
  }
}
