/*
 * Reads and writes ASN.1 BER data through one class that keeps two separate sets of state. For
 * reading, Data, Position and limit form a cursor: ReadHeader decodes a tag byte and a length, the
 * Read methods consume one element's contents, and SeekElement skips to the N-th element.
 * OpenConstructed creates a child reader over a constructed element's contents, and
 * CloseConstructed hands the end position back to the parent. For writing, the parameterless
 * constructor creates an output buffer, the Write methods append encoded elements to it, and
 * BuildEncodedBlock wraps it in the tag's own header. Most failures surface as CodedException with
 * codes 446 (decoding), 447 (out of data) or 445 (encoding).
 */
using System;

namespace PaymentGateway {
// ASN.1 BER reader and writer
internal sealed class Asn1Reader {
    protected internal byte[] Data = ChannelState.EmptyBytes;
protected internal int Position = 0;
    /// <summary>
    /// seekPosition and seekIndex cache where SeekElement last stopped, so a forward seek continues
    /// from there instead of rescanning from the start.
    /// </summary>
    private int seekPosition = 0;
    private int seekIndex = 0;
/// <summary>
/// Reads never go past limit, which for a child of a definite-length element is the end of that
/// element's contents rather than the end of Data.
/// </summary>
protected internal int limit = 0;
protected internal int tagByte = 0;
    protected internal int length = 0;
protected internal bool isIndefinite = false;
    /// <summary>
    /// True when the parent element used indefinite length, so this reader's contents end with two
    /// end-of-contents bytes rather than at a known limit.
    /// </summary>
    protected internal bool nested = false;
    protected internal bool isEndMarker = false;
private int tag = 0;
private MemoryBuffer output = null;
protected internal Asn1Reader parent = null;
    internal bool preferDefinite = true;
    /// <summary>
    /// Set by WriteEncoded to an offset within output; when nonzero, BuildEncodedBlock forces an
    /// indefinite-length header and reports this offset plus two as HeaderLength.
    /// </summary>
    internal int prefixLength = 0;

	internal Asn1Reader(byte[] data, int tagNumber, Asn1Reader parentReader) {
        Data = data;
    tag = tagNumber;
		// The parent's isIndefinite was just set by the ReadHeader call in OpenConstructed, so it
		// describes the element this child reads.
		nested = parentReader.isIndefinite;
        limit = data.Length;
        parent = parentReader;
	}

    internal Asn1Reader(byte[] data, int tagNumber) {
        Data = data;
        tag = tagNumber;
        limit = data.Length;
    }

	internal Asn1Reader(byte[] data) {
        Data = data;
        limit = data.Length;
	}

    internal int GetTagByte() {
        return tagByte;
    }

	internal bool IsEndOfData() {
		return !HasNextElement();
	}

    protected internal bool HasNextElement() {
// Peeks by parsing the next header and then restoring Position, length and tagByte; isIndefinite
// and isEndMarker keep the values from the peeked header.
int savedPosition = Position;
int savedLength = this.length;
int savedTag = tagByte;
bool result;
try {
if (Position >= limit) {
result = false;
} else {
ReadHeader();
if (isEndMarker) {
result = false;
} else if (nested) {
result = true;
} else {
// Otherwise the element counts only if its declared contents fit inside Data; e.g. Position 10
// after the header with length 5 needs a Data.Length of at least 15.
result = Position + this.length - 1 < Data.Length;
}
}
} catch (CodedException ex) {
// Running out of bytes while reading the header (code 447) means there is no element; other
// decoding errors propagate.
if (ex.ErrorCode() == 447) {
result = false;
} else {
throw ex;
}
}
Position = savedPosition;
this.length = savedLength;
tagByte = savedTag;
return result;
    }

	/// <summary>
	/// Replaces Data with just the contents of the next element, so later reads and seeks are
	/// relative to that element; the seek cache is reset for the same reason.
	/// </summary>
	internal void TrimToElement() {
ReadHeader();
if (Position + this.length > Data.Length) {
throw new CodedException(447, "No more data.");
}
        byte[] element = new byte[this.length];
        TimeHelper.SafeCopy(Data, Position, element, 0, this.length);
        Data = element;
        limit = this.length;
Position = seekPosition = seekIndex = 0;
	}

    internal static string FormatObjectId(int[] objectId) {
        System.Text.StringBuilder builder = new System.Text.StringBuilder();
        int count = objectId.Length;
        int index = 0;
while (index < count) {
// Masking with 0xFFFFFFFF widens to long so each arc prints as unsigned; an arc of -1 prints as
// 4294967295.
builder.Append(objectId[index] & 4294967295L);
if (index < count - 1) {
builder.Append('.');
}
index++;
}
        return builder.ToString();
    }

    internal Asn1Reader ReadNestedReader(int index) {
        // Returns a separate reader over the contents of the element at index, carrying that
        // element's tag byte as its tag.
        return (new Asn1Reader(ReadBytes(index), tagByte));
    }

	internal int ReadInteger() {
ReadHeader();
int i;
int value;
// Values longer than four bytes are accepted only when the extra leading bytes are zero, since the
// result must fit an int.
if (this.length > 4) {
i = 0;
while (i < this.length - 4) {
if (ReadByte() != 0) throw new CodedException(446, "Error decoding.");
i++;
}
}
// Sign extension: the top bit of the first remaining byte seeds the value with all ones or all
// zeros; e.g. bytes FF 7F give -1, then -1, then -129.
value = ((PeekByte() & 128) != 0) ? -1 : 0;
i = 0;
while (i < Math.Min(this.length, 4)) {
value = (value << 8) | ReadByte();
i++;
}
return value;
    }

    internal byte[] ReadBytes(int index) {
SeekElement(index);
return ReadValueBytes();
    }

/// <summary>
/// The child shares Data and starts right after this element's header; for definite length its
/// limit is the end of the contents, for indefinite length it keeps Data.Length and relies on the
/// end marker.
/// </summary>
protected internal Asn1Reader OpenConstructed() {
ReadHeader();
Asn1Reader child = null;
child = new Asn1Reader(Data, tagByte, this);
child.Position = Position;
if (!isIndefinite) child.limit = Position + this.length;
return child;
    }

    protected internal void CloseConstructed() {
// The child must have consumed every element before it is closed.
if (!IsEndOfData()) {
throw new CodedException(446, "Error decoding.");
}
if (nested) {
// Skips the two end-of-contents bytes that close an indefinite-length element.
Position += 2;
}
if (parent != null) {
// Hands the position past this element back to the parent, so the parent's reading continues after
// it.
parent.Position = Position;
}
    }

    internal byte[] ReadValueBytes() {
ReadHeader();
byte[] value;
Asn1Reader child;
ByteArrayBuilder builder;
if (!isIndefinite) {
// Guards against a length that claims more bytes than Data holds.
if (Position + this.length > Data.Length) {
throw new CodedException(447, "No more data.");
}
value = new byte[this.length];
TimeHelper.SafeCopy(Data, Position, value, 0, this.length);
Position += this.length;
return value;
} else {
if ((tagByte | 32) == 0) {
throw new CodedException(446, "Error decoding.");
}
// Steps back over the two-byte header (one tag byte plus 0x80) so OpenConstructed can parse it
// again; the constructed value's segments are then read one by one and concatenated.
Position -= 2;
child = OpenConstructed();
builder = new ByteArrayBuilder();
while (!child.IsEndOfData()) {
builder.Append(child.ReadValueBytes());
}
child.CloseConstructed();
return builder.ToArray();
}
    }

    internal int[] ReadObjectIdAt(int index) {
SeekElement(index);
return ReadObjectId();
    }

	internal string ReadObjectIdText() {
        return FormatObjectId(ReadObjectId());
	}

	internal int[] ReadObjectId() {
        int subId = 0;
        // Slot 0 is kept for splitting the first subidentifier into two arcs at the end, so
        // decoded subidentifiers start at index 1.
        int count = 1;
        int[] arcs = new int[255]; // maxobjid    
    
        this.ReadHeader();
if (this.length == 0) {
throw new CodedException(446, "Error decoding.");
}
int current;
int remaining = this.length;
while (remaining > 0) {
subId = 0;
do {
current = ReadByte();
// Rejects a subidentifier that already uses its top seven bits, since one more 7-bit shift would
// overflow 32 bits.
if ((subId & 4261412864L) != 0) {
throw new CodedException(446, "Error decoding: subidentifier too loong.");
}
// Masking with -129 clears the continuation bit 0x80 before the seven payload bits are appended.
subId = (subId << 7) + (current & (-129));
remaining--;
} while ((current & 128) != 0);
if (count == 255) {
throw new CodedException(446, "Error decoding: MaxObjID value (" + 255 + ") has been reached.");
}
arcs[count++] = subId;
}
int[] result = new int[count];
TimeHelper.SafeCopy(arcs, 0, result, 0, count);
// The first subidentifier encodes 40*X+Y; e.g. bytes 2A 86 48 decode to 42 and 840, giving
// 1.2.840.
subId = result[1];
result[0] = subId / 40;
result[1] = subId % 40;
return result;
	}

    internal string ReadObjectIdTextAt(int index) {
return FormatObjectId(ReadObjectIdAt(index));
    }

	internal void ReadNull() {
ReadHeader();
if (this.length != 0) {
throw new CodedException(446, "Error decoding: malformed NULL.");
}
	}

    // Decodes an ASN.1 tag header
    internal void ReadHeader() {
        tagByte = ReadByte();
        // High-tag-number form (low five bits all set) is not handled and is reported as error
        // 305.
        if ((tagByte & 31) == 31) {
            throw new CodedException(305, "Unsupported version.");
        }
        ReadLength();
    }

    internal void ReadLength() {
int lengthByte = ReadByte();
// An end-of-contents marker is detected when both the tag byte and the length byte are 0, with bit
// 0x20 ignored in both.
isEndMarker = (this.tagByte & (-33)) == 0 && (lengthByte & (-33)) == 0;
if (isEndMarker) return;
if ((lengthByte & 128) > 0) {
// Long form: the low seven bits give how many length bytes follow, or 0 for indefinite length.
lengthByte = (byte)(lengthByte & ~128);
isIndefinite = lengthByte == 0;
if (isIndefinite) return;
// At most four length bytes are read, so the length fits an int; e.g. 82 01 2C gives 300.
if (lengthByte > 4) {
throw new CodedException(446, "Error decoding.");
}
this.length = 0;
for (int i = 0; i < lengthByte;) {
this.length = (this.length << 8) | ReadByte();
i++;
}
} else {
isIndefinite = false;
this.length = lengthByte;
}
    }

    protected internal int PeekByte() {
        if (Position < limit) 
            return Data[Position]&0xFF;
        else throw new CodedException(447, "No more data.");
    }

    /// <summary>
    /// Bytes are bounded by limit, not Data.Length, so a child reader cannot read past its element.
    /// </summary>
    internal int ReadByte() {
        if (Position < limit) 
            return Data[Position++]&0xFF;
        else throw new CodedException(447, "No more data.");
    }

    // Positions the cursor to N-th  ASN.1 item
    internal void SeekElement(int index) {
        // A backward seek restarts from the beginning of Data, because the cache only moves
        // forward.
        if (index < seekIndex) {
            seekIndex = seekPosition = 0;
}
        Position = seekPosition;
while (seekIndex < index) {
// Each earlier element is skipped by reading its header and jumping over its contents.
ReadHeader();
Position += this.length;
            seekIndex++;
        }
// Caches the reached position so the next seek to the same or a later index continues from here.
seekPosition = Position;
    }

    /// <summary>
    /// Only this constructor creates output, so the Write methods are meant for readers built this
    /// way.
    /// </summary>
    internal Asn1Reader() {
        output = new MemoryBuffer();
    }

    /// <summary>
    /// Any run of non-digits separates arcs, so "1.2.840" and "1 2 840" both give 1, 2, 840; a
    /// minus sign is skipped like any other separator, and the scratch array holds 255 arcs.
    /// </summary>
    internal static int[] ParseObjectId(string text) {
        int[] arcs = new int[255];
        int count = 0;
        int start = 0;
        int end = 0;
        int textLength = text.Length;
        while (end < textLength) {
            start = end;
            while (start < textLength && !Char.IsDigit(text[start])) {
                start++;
            }
            end = start;
            while (end < textLength && Char.IsDigit(text[end])) {
                end++;
            }
            if (start != end) {
                // Each digit run is parsed as a 64-bit number and then cast to int.
                arcs[count++] = (int)Int64.Parse(BufferUtil.Substring(text, start, end));
            }
        }
        int[] result = new int[count];
        TimeHelper.SafeCopy(arcs, 0, result, 0, count);
        return result;
    }
    
internal void SetTagNumber(int tagNumber) {
tag = tagNumber;
}

internal void WriteEncoded(EncodedContent content) {
// When the content reports a header length, prefixLength records the end of that header as an
// offset within this output (header length plus bytes already written), which later forces
// BuildEncodedBlock into indefinite-length form.
if (content.HeaderLength > 0)
prefixLength = content.HeaderLength + (int)(output.GetLength());
try {
output.WriteBytes(content.Bytes);
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
}

internal void WriteRaw(byte[] bytes) {
try {
output.WriteBytes(bytes);
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
}

	internal void WriteInteger(int value) {
		WriteTaggedInteger(value, 2);
	}

	internal void WriteNull() {
		WriteEmptyTag(5);
	}

	internal void WriteObjectIdText(string text, int tagNumber) {
		EncodeObjectId(ParseObjectId(text), tagNumber);
	}

	internal void WriteObjectId(string text) {
		EncodeObjectId(ParseObjectId(text), 6);
	}

	internal void SetSequenceTag() {
		tag = 48;
	}


    internal void WriteTaggedInteger(int value, int tagNumber) {
// 0xFF800000 covers the top nine bits; while they are all zeros or all ones the top byte is
// redundant in two's complement and is dropped by shifting left. E.g. 127 shrinks to the single
// byte 7F, while 128 keeps two bytes, 00 80.
uint mask = 4286578688u;
int byteCount = 4;
while (((value & (long)mask) == 0L || (value & (long)mask) == (long)mask) && byteCount > 1) {
byteCount--;
value <<= 8;
}
try {
WriteHeader((StreamBuffer)output, tagNumber, byteCount);
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
// Emits the remaining bytes from the top of value, shifting each next byte into the top position.
mask = 4278190080u;
while (byteCount > 0) {
output.WriteIntAsByte((int)(byte)((uint)(value & (int)mask) >> 24));
value <<= 8;
byteCount--;
}
    }

    internal void WriteTaggedBytes(byte[] bytes, int tagNumber) {
if (bytes == null) {
throw new CodedException(445, "Error encoding.");
}
try {
WriteHeader((StreamBuffer)output, tagNumber, bytes.Length);
output.WriteBytes(bytes);
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
    }

    internal void WriteBitString(byte[] bytes, int tagNumber) {
// The first byte is the count of unused bits in the last byte and must be 0 to 7.
if (bytes == null || bytes.Length == 0 || bytes[0] > 7) {
throw new CodedException(445, "Error encoding.");
}
WriteTaggedBytes(bytes, tagNumber);
    }

	internal void WriteEmptyTag(int tagNumber) {
try {
WriteHeader((StreamBuffer)output, tagNumber, 0);
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
	}

    private void EncodeObjectId(int[] arcs, int tagNumber) {
int count = arcs.Length;
int index = 0;
MemoryBuffer encoded = new MemoryBuffer();
// With fewer than two arcs a single zero byte is written for the first pair, and a lone arc is not
// encoded.
if (count < 2) {
encoded.WriteIntAsByte(0);
index++;
} else {
// The first two arcs combine as 40*X+Y, e.g. 1.2 becomes 42.
encoded.WriteIntAsByte(40 * arcs[0] + arcs[1]);
index += 2;
}
while (index < count) {
uint arc = (uint)arcs[index++];
// Arcs below 127 fit in one byte; larger ones are split into 7-bit groups, highest first, each but
// the last with bit 0x80 set.
if (0 <= arc && arc < 127) { // 0..126
encoded.WriteLongAsByte((long)arc);
continue;
}
uint mask = 127; // mask
int shift = 0; // its shift in bits
uint probe = 127; // loop's mask
int probeShift = 0;
// Finds the highest 7-bit group holding set bits; the probe shifts out of 32 bits after the group
// at bit 28, which has only four bits.
while (probe != 0) { // find max shift
if ((arc & probe) != 0) {
mask = probe;
shift = probeShift;
}
probe <<= 7;
probeShift += 7;
}
while (mask != 127) {
// Shifting the four-bit top mask 0xF0000000 right by 7 keeps only part of the group at bit 21, so
// the full group mask 0x0FE00000 is restored. E.g. 840 is written as 86 48.
if (mask == 31457280u) {
mask = 266338304u;
}
encoded.WriteLongAsByte((long)(((arc & mask) >> shift) | 0x80));
mask >>= 7;
shift -= 7;
}
encoded.WriteLongAsByte((long)(arc & mask));
}
byte[] encodedBytes = encoded.GetBytes();
try {
WriteHeader((StreamBuffer)output, tagNumber, encodedBytes.Length);
output.WriteBytes(encodedBytes);
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
	}

internal void AppendReader(Asn1Reader other) {
try {
if (other.tag != 0) {
// Wraps the other writer's output in a definite-length header for its tag when it has one;
// otherwise the bytes are copied as they are.
WriteHeader((StreamBuffer)output, other.tag, (int)(other.output.GetLength()));
}
output.WriteBytes(other.output.GetBytes());
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
}

    private static void WriteHeader(StreamBuffer stream, int tagNumber, int contentLength) {
stream.WriteIntAsByte(tagNumber);
WriteLengthBytes(stream, contentLength);
    }

    /// <summary>
    /// Length byte 0x80 marks indefinite length; the contents must then end with two zero bytes,
    /// which BuildEncodedBlock appends.
    /// </summary>
    private static void WriteIndefiniteHeader(StreamBuffer stream, int tagNumber) {
stream.WriteIntAsByte(tagNumber);
stream.WriteIntAsByte(128);
    }

    private static void WriteLengthBytes(StreamBuffer stream, int contentLength) {
if (contentLength < 128) {
stream.WriteIntAsByte(contentLength);
return;
}
// Long form: counts bytes up to the highest nonzero one, writes 0x80 plus that count, then the
// length big-endian; e.g. 300 becomes 82 01 2C.
int byteCount = 0;
for (int n = 0; n < 4; n++) {
if ((contentLength >> (8 * n)) != 0) byteCount = n + 1;
}
stream.WriteIntAsByte(byteCount | 128);
for (int i = byteCount; i > 0; i--) {
stream.WriteLongAsByte((long)(((uint)contentLength >> (8 * i - 8)) & 255));
}
    }

internal void SetPreferDefinite(bool value) {
preferDefinite = value;
}

internal byte[] GetEncodedBytes()
{EncodedContent content = BuildEncodedBlock();
	return content.Bytes;
}

internal EncodedContent BuildEncodedBlock()
{
EncodedContent content = new EncodedContent();
if (tag != 0) {
MemoryBuffer buffer = new MemoryBuffer();
try {
// An indefinite header is used when a nested block recorded an offset or definite form is turned
// off; HeaderLength then adds the two header bytes to that offset.
if (prefixLength > 0 || !preferDefinite) {
WriteIndefiniteHeader((StreamBuffer)buffer, tag);
content.HeaderLength = prefixLength + 2;
} else {
WriteHeader((StreamBuffer)buffer, tag, (int)(output.GetLength()));
}
buffer.WriteBytes(output.GetBytes());
if (content.HeaderLength != 0) {
// Two zero bytes close the indefinite-length contents.
buffer.WriteBytes(new byte[2]);
}
content.Bytes = buffer.GetBytes();
} catch (System.IO.IOException ex) {
throw new CodedException(ex);
}
} else {
// Without a tag the output is returned as it is, and its recorded offset passes through unchanged.
content.Bytes = output.GetBytes();
content.HeaderLength = prefixLength;
}
return content;
}
} // ~class
} // ~ns
