/*
 * Base of the BER reader and writer. Decode reads a tag-and-length header and then the content. It
 * can be called again with a longer buffer when it returns before complete, because headerRead and
 * complete record how far it got. On success, OnDecoded lets a subclass turn the raw content into
 * a value. Encoding runs WriteContents on a fresh Asn1Reader and then calls BuildEncodedBlock.
 */
using System;

namespace PaymentGateway {
  internal class Asn1Object {
    /// <summary>
    /// Expected tag, 5 by default; subclasses set their own in their constructors.
    /// </summary>
    internal Int32 tag = 5;
    internal Byte[] content = new byte[0];
    /// <summary>
    /// When true, Decode compares the header tag with tag; constructed parents turn it off for
    /// their children.
    /// </summary>
    internal Boolean definiteLength = true;
    internal Boolean flagged = true;
    internal Int32 headerSize = 0;
    internal Int32 rawTag = 0;
    internal Int32 contentLength = 0;
    internal Boolean indefinite = false;
    internal Boolean headerRead = false;
    internal Boolean complete = false;

    public void SetTag(Int32 value) {
      tag = value;
    }

    public void SetDefiniteLength(Boolean value) {
      definiteLength = value;
    }

    public void SetFlagged(Boolean value) {
      flagged = value;
    }

    public Boolean IsFlagged() {
      return flagged;
    }

    public virtual void WriteContents(Asn1Reader writer) {
      writer.WriteTaggedBytes(content, tag);
    }

    /// <summary>
    /// Decodes from the start of data and throws 447 if the buffer does not hold a whole value.
    /// </summary>
    public void DecodeRequired(Byte[] data) {
      this.Decode(data, 0);
      if (!this.complete) {
        throw new CodedException(447, "No more data.");
      }
    }

    public virtual Int32 Decode(Byte[] data, Int32 offset) {
      Boolean check = !this.complete;
      if (!check) {
        return offset;
      }
      else {
        check = headerRead;
        if (!check) {
          offset = DecodeHeader(data, offset);
          check = headerRead;
          if (!check) {
            return offset;
          }

          // A definite zero length finishes the value at once with empty content, and OnDecoded is
          // not run.
          check = indefinite || contentLength != 0;
          if (!check) {
            this.complete = true;
            return offset;
          }

          check = !definiteLength;
          if (!check) {
            CheckTag();
          }
        }

        offset = DecodeContent(data, offset);
        check = !this.complete;
        if (!check) {
          OnDecoded();
        }

        return offset;
      }
    }

    protected internal virtual Int32 DecodeContent(Byte[] data, Int32 offset) {
      Boolean check = !indefinite;
      if (!check) {
        throw new CodedException(702, "Not implemented.");
      }

      // If the content is not all in data yet, the offset is returned unchanged so the caller can
      // retry with more bytes.
      check = !headerRead || offset + contentLength > data.Length;
      if (!check) {
        content = BufferUtil.CopyRange(data, offset, contentLength);
        offset += contentLength;
        this.complete = true;
      }
      else {
        return offset;
      }

      offset = DecodeEndOfContents(data, offset);
      return offset;
    }

    protected internal virtual void OnDecoded() {}

    public Int32 DecodeHeader(Byte[] data, Int32 offset) {
      Int32 size, lengthByte, index;
      // With fewer than two bytes left, nothing is consumed and headerRead stays false.
      Boolean check = data.Length - offset >= 2;
      if (!check) {
        return offset;
      }
      else {
        rawTag = ReadByte(data, offset++);
        size = 1;
        // A tag byte with its low five bits all set introduces a multi-byte tag, and such tags are
        // rejected.
        check = !((rawTag & 31) == 31);
        if (!check) {
          throw new CodedException(305, "Unsupported version.");
        }

        lengthByte = ReadByte(data, offset++);
        size++;
        // Once bit 0x20 is cleared from both bytes, a 00 00 pair marks the value complete without
        // setting headerRead.
        this.complete = (rawTag & -33) == 0 && (lengthByte & -33) == 0;
        check = !this.complete;
        if (!check) {
          return offset;
        }

        check = (lengthByte & 128) <= 0;
        if (!check) {
          // Long form: the low seven bits give the count of length bytes, at most four, and zero
          // means an indefinite length. For example, 82 01 00 reads two length bytes, giving
          // contentLength 256 and headerSize 4.
          lengthByte = lengthByte & -129;
          indefinite = lengthByte == 0;
          check = !indefinite;
          if (!check) {
            headerRead = true;
            return offset;
          }

          check = lengthByte <= 4;
          if (!check) {
            throw new CodedException(446, "Error decoding.");
          }

          contentLength = 0;
          check = offset + lengthByte <= data.Length;
          if (!check) {
            // Steps back over the tag and the first length byte so that a later call rereads the
            // whole header.
            return offset - 2;
          }

          index = 0;
          while (index < lengthByte) {
            contentLength = contentLength << 8 | ReadByte(data, offset++);
            size++;
            index++;
          }
        }
        else {
          contentLength = lengthByte;
        }

        headerRead = true;
        headerSize = size;
        return offset;
      }
    }

    protected internal Int32 ReadByte(Byte[] data, Int32 offset) {
      return data[offset] & 255;
    }

    public Byte[] GetBytes() {
      EncodedContent encoded = this.Encode();
      return encoded.Bytes;
    }

    public EncodedContent Encode() {
      Asn1Reader writer = new Asn1Reader();
      WriteContents(writer);
      return writer.BuildEncodedBlock();
    }

    protected internal void CheckTag() {
      // Bit 0x20 (the constructed bit) is ignored, so an expected tag of 48 matches a header tag
      // of 16 or 48.
      Int32 found = rawTag & -33;
      if (!(found == (tag & -33))) {
        Int32 code = 222;
        Object[] parts = new Object[4];
        parts[0] = "ASN type mismatch. Expected: ";
        parts[1] = tag;
        parts[2] = " Found: ";
        parts[3] = rawTag;
        throw new CodedException(code, String.Concat(parts));
      }
    }

    public void SetTagFromHeader() {
      tag = rawTag;
    }

    /// <summary>
    /// With an indefinite length, the next two bytes must be 00 00 or 446 is thrown. If fewer than
    /// two bytes remain, the offset is returned and complete is left unset.
    /// </summary>
    public Int32 DecodeEndOfContents(Byte[] data, Int32 offset) {
      Boolean check = !indefinite;
      if (!check) {
        check = offset + 1 < data.Length;
        if (!check) {
          return offset;
        }

        check = ReadByte(data, offset) != 0 || ReadByte(data, offset + 1) != 0;
        if (!check) {
          offset += 2;
        }
        else {
          throw new CodedException(446, "Error decoding.");
        }
      }

      this.complete = true;
      return offset;
    }
  }
}
