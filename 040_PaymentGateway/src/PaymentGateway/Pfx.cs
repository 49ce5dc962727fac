/*
 * Encodes and decodes a SEQUENCE of a version, an algorithm-identifier element, MAC data held as
 * an octet string and an optional [0] element. Writing emits the three required fields in order
 * and adds the [0] element only when it is flagged. Reading takes the fields in the same order. It
 * then uses the declared content length and a one-byte peek to decide whether the optional element
 * follows.
 */
namespace PaymentGateway
{
    using System;

    internal sealed class Pfx : Asn1Object
    {
        internal Asn1Int Version = new Asn1Int();
        internal ContentInfo2 AuthSafe = new ContentInfo2();
        internal MacDataField MacData = new MacDataField();
        internal Asn1ImplicitSet OptionalTag = new Asn1ImplicitSet();

        private bool optionalChecked = false;
        public Pfx()
        {
            this.tag = 0x30;
            // The optional element starts unflagged, so a newly built Pfx writes only the three
            // required fields unless a caller or a decode flags it.
            this.OptionalTag.SetFlagged(false);
            this.OptionalTag.tag = 0xa0;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            this.Version.WriteContents(inner);
            this.AuthSafe.WriteContents(inner);
            this.MacData.WriteContents(inner);
            if (this.OptionalTag.IsFlagged())
            {
                this.OptionalTag.SetTag(0xa0);
                this.OptionalTag.WriteContents(inner);
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            // For example, content at offset 2 with contentLength 60 gives end 62. If MacData
            // finishes at 62, nothing optional follows and the peek is skipped.
            int end = offset + this.contentLength;
            offset = Version.Decode(data, offset);
            if (!Version.complete)
                return offset;

            offset = AuthSafe.Decode(data, offset);
            if (!AuthSafe.complete)
                return offset;

            offset = MacData.Decode(data, offset);
            if (!MacData.complete)
                return offset;

            if (offset == end)
            {
                offset = DecodeEndOfContents(data, offset);
                return offset;
            }

            if (!this.optionalChecked)
            {
                // With no byte left to inspect, the method returns before the end-of-contents step
                // and leaves optionalChecked false.
                if (offset >= data.Length)
                    return offset;

                CheckOptionalTag(data, offset);
            }

            if (OptionalTag.IsFlagged())
            {
                offset = OptionalTag.Decode(data, offset);
                if (!OptionalTag.complete)
                    return offset;
            }

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }

        private void CheckOptionalTag(byte[] data, int offset)
        {
            // The flag is only raised on 0xa0 and is never cleared here.
            if (ReadByte(data, offset) == 0xa0)
                OptionalTag.SetFlagged(true);
            this.optionalChecked = true;
        }
    }

    /// <summary>
    /// Both classes here are bare subclasses that inherit all their encoding and decoding behaviour
    /// from their bases.
    /// </summary>
    internal sealed class MacDataField : Asn1OctetString
    {
        public MacDataField()
        {
        }
    }

    internal sealed class ContentInfo2 : AlgorithmIdentifier
    {
        public ContentInfo2()
        {
        }
    }
}
