/*
 * Defines ASN.1 DER structures that each turn a fixed set of fields into one tagged block and read
 * those fields back from a byte array in the same order. To write, each composite type encodes its
 * fields into a fresh Asn1Reader, sets its outer tag (0x30 SEQUENCE for every composite here) and
 * passes the built block to the caller's writer. To read, fields are decoded in declaration order,
 * and decoding stops with the current offset as soon as a field reports it is not complete.
 * Optional trailing fields are detected by peeking at the next tag byte, and that decision is
 * remembered in a per-object flag. The list types check each child's type when writing and create
 * a fresh child of their item type for each element when decoding.
 */
namespace PaymentGateway
{
    using System;

    /// <summary>
    /// Encodes a SEQUENCE made of a version number, eight integers kept as raw bytes and an
    /// optional trailing list of SafeBag entries. Nothing here matches fields by tag, so the write
    /// order and the read order must stay identical.
    /// </summary>
    internal sealed class AuthenticatedSafe : Asn1Object
    {
        internal Asn1Int Version = new Asn1Int();
        internal Asn1RawInteger Modulus = new Asn1RawInteger();
        internal Asn1RawInteger PublicExponent = new Asn1RawInteger();
        internal Asn1RawInteger PrivateExponent = new Asn1RawInteger();
        internal Asn1RawInteger Prime1 = new Asn1RawInteger();
        internal Asn1RawInteger Prime2 = new Asn1RawInteger();
        internal Asn1RawInteger Exponent1 = new Asn1RawInteger();
        internal Asn1RawInteger Exponent2 = new Asn1RawInteger();
        internal Asn1RawInteger Coefficient = new Asn1RawInteger();
        internal AuthSafeItemList Items = new AuthSafeItemList();

        /// <summary>
        /// Set once the byte after Coefficient has been inspected, so a later DecodeContent call on
        /// the same object reuses that presence decision instead of peeking again.
        /// </summary>
        private bool itemsChecked = false;

        public AuthenticatedSafe()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            // The fields are collected in a separate buffer so the outer tag can be applied to the
            // whole field set at once before it reaches output.
            Asn1Reader inner = new Asn1Reader();

            this.Version.WriteContents(inner);
            Modulus.WriteContents(inner);
            PublicExponent.WriteContents(inner);
            PrivateExponent.WriteContents(inner);
            Prime1.WriteContents(inner);
            Prime2.WriteContents(inner);
            Exponent1.WriteContents(inner);
            Exponent2.WriteContents(inner);
            Coefficient.WriteContents(inner);
            // The list is written only when flagged, either by the caller or by an earlier decode
            // that saw a 0x30 byte. Otherwise the SEQUENCE ends after Coefficient.
            if (this.Items.IsFlagged())
            {
                // The list is written under tag 0x30, which is the byte decoding checks for.
                this.Items.SetTag(0x30);
                this.Items.WriteContents(inner);
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            // end marks where this SEQUENCE's content stops. For example, content starting at
            // offset 4 with contentLength 300 gives end 304, which is then compared with the
            // offset reached after Coefficient.
            int end = offset + this.contentLength;
            // Each Decode returns the offset just past what it consumed. If a field reports it is
            // incomplete, the offset reached so far is returned at once and the later fields stay
            // undecoded.
            offset = this.Version.Decode(data, offset);
            if (!this.Version.complete)
                return offset;

            offset = Modulus.Decode(data, offset);
            if (!Modulus.complete)
                return offset;

            offset = PublicExponent.Decode(data, offset);
            if (!PublicExponent.complete)
                return offset;

            offset = PrivateExponent.Decode(data, offset);
            if (!PrivateExponent.complete)
                return offset;

            offset = Prime1.Decode(data, offset);
            if (!Prime1.complete)
                return offset;

            offset = Prime2.Decode(data, offset);
            if (!Prime2.complete)
                return offset;

            offset = Exponent1.Decode(data, offset);
            if (!Exponent1.complete)
                return offset;

            offset = Exponent2.Decode(data, offset);
            if (!Exponent2.complete)
                return offset;

            offset = Coefficient.Decode(data, offset);
            if (!Coefficient.complete)
                return offset;

            // When Coefficient exactly fills the content, no list follows.
            if (offset == end)
                return DecodeEndOfContents(data, offset);

            if (!this.itemsChecked)
            {
                // When there is no byte left to peek at, the method returns before the
                // end-of-contents step. itemsChecked stays false, so the next call peeks again.
                if (offset >= data.Length)
                    return offset;

                CheckItemsTag(data, offset);
            }

            // If the peeked byte was not 0x30, the list stays unflagged and decoding goes straight
            // to the end of contents at the current offset.
            if (this.Items.IsFlagged())
            {
                offset = this.Items.Decode(data, offset);
            }

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }

        /// <summary>
        /// This only ever raises the flag. A list the caller flagged beforehand stays flagged even
        /// when the byte is something other than 0x30.
        /// </summary>
        private void CheckItemsTag(byte[] data, int offset)
        {
            if (ReadByte(data, offset) == 0x30)
                this.Items.SetFlagged(true);
            this.itemsChecked = true;
        }
    }

    /// <summary>
    /// A SEQUENCE OF SafeBag: writing requires every child to be a SafeBag, and decoding builds
    /// each element through CreateChild.
    /// </summary>
    internal sealed class AuthSafeItemList : Asn1Constructed
    {
        public AuthSafeItemList()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();
            int index = 0;

            // Children are written in list order, and the first child that is not a SafeBag throws
            // CodedException 222. An empty list still produces a SEQUENCE with no content.
            while (index < this.children.Size())
            {
                if (!(this.children.ItemAt(index) is SafeBag))
                    throw new CodedException(222, "Type validation error in OtherPrimeInfos.");
                ((SafeBag)this.children.ItemAt(index)).WriteContents(inner);
                index++;
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override Asn1Object CreateChild()
        {
            return new SafeBag();
        }
    }

    /// <summary>
    /// Three integers in a fixed order with no optional part. Decoding either consumes all three
    /// and then the end of contents, or stops at the first incomplete one.
    /// </summary>
    internal sealed class SafeBag : Asn1Object
    {
        internal Asn1Integer BagId = new Asn1Integer();
        internal Asn1Integer BagValue = new Asn1Integer();
        internal Asn1Integer BagAttributes = new Asn1Integer();

        public SafeBag()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            BagId.WriteContents(inner);
            BagValue.WriteContents(inner);
            this.BagAttributes.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = BagId.Decode(data, offset);
            if (!BagId.complete)
                return offset;

            offset = BagValue.Decode(data, offset);
            if (!BagValue.complete)
                return offset;

            offset = this.BagAttributes.Decode(data, offset);
            if (!this.BagAttributes.complete)
                return offset;

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    /// <summary>
    /// Adds nothing to Asn1RawInteger and sets no tag of its own, so it encodes and decodes exactly
    /// as its base does.
    /// </summary>
    internal sealed class PfxVersion : Asn1RawInteger
    {
        public PfxVersion()
        {
        }
    }

    /// <summary>
    /// Two raw integers in a SEQUENCE, always written and read as Salt then IterationCount.
    /// </summary>
    internal sealed class MacSaltIterations : Asn1Object
    {
        internal Asn1RawInteger Salt = new Asn1RawInteger();
        internal Asn1RawInteger IterationCount = new Asn1RawInteger();

        public MacSaltIterations()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            this.Salt.WriteContents(inner);
            IterationCount.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = this.Salt.Decode(data, offset);
            if (!this.Salt.complete)
                return offset;

            offset = IterationCount.Decode(data, offset);
            if (!IterationCount.complete)
                return offset;

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    internal sealed class KeyDerivationParams : Asn1Object
    {
        internal Asn1RawInteger Prime = new Asn1RawInteger();
        internal Asn1RawInteger Subprime = new Asn1RawInteger();
        internal Asn1RawInteger Generator = new Asn1RawInteger();
        /// <summary>
        /// SubPrime and Base return the same objects as Subprime and Generator, so a value set
        /// through either name is the one that gets written.
        /// </summary>
        internal Asn1RawInteger SubPrime => Subprime;
        internal Asn1RawInteger Base => Generator;

        public KeyDerivationParams()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            Prime.WriteContents(inner);
            Subprime.WriteContents(inner);
            Generator.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = Prime.Decode(data, offset);
            if (!Prime.complete)
                return offset;

            offset = Subprime.Decode(data, offset);
            if (!Subprime.complete)
                return offset;

            offset = Generator.Decode(data, offset);
            if (!Generator.complete)
                return offset;

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    /// <summary>
    /// A SEQUENCE of a DigestInfo, an AlgorithmIdentifier and a bit string. There is no presence
    /// check, so all three must appear in the input in this order.
    /// </summary>
    internal sealed class MacDataBody : Asn1Object
    {
        internal DigestInfo DigestInfo = new DigestInfo();
        internal AlgorithmIdentifier MacSalt = new AlgorithmIdentifier();
        internal Asn1BitString Iterations = new Asn1BitString();

        public MacDataBody()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            DigestInfo.WriteContents(inner);
            MacSalt.WriteContents(inner);
            Iterations.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = DigestInfo.Decode(data, offset);
            if (!DigestInfo.complete)
                return offset;

            offset = MacSalt.Decode(data, offset);
            if (!MacSalt.complete)
                return offset;

            offset = Iterations.Decode(data, offset);
            if (!Iterations.complete)
                return offset;

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    internal sealed class DigestInfo : Asn1Object
    {
        internal Asn1Int AlgorithmId = new Asn1Int();
        internal Asn1SetOf AlgorithmParams = new Asn1SetOf();
        internal SubjectPublicKeyInfo DigestValue = new SubjectPublicKeyInfo();
        internal Asn1ImplicitSet OptionalTag = new Asn1ImplicitSet();

        public DigestInfo()
        {
            this.tag = 0x30;
            // OptionalTag carries the context tag [0] (0xa0). Unlike the one in Pfx, it is written
            // and decoded every time, with no flag check.
            OptionalTag.tag = 0xa0;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            AlgorithmId.WriteContents(inner);
            AlgorithmParams.WriteContents(inner);
            DigestValue.WriteContents(inner);
            OptionalTag.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = AlgorithmId.Decode(data, offset);
            if (!AlgorithmId.complete)
                return offset;

            offset = AlgorithmParams.Decode(data, offset);
            if (!AlgorithmParams.complete)
                return offset;

            offset = DigestValue.Decode(data, offset);
            if (!DigestValue.complete)
                return offset;

            offset = OptionalTag.Decode(data, offset);
            if (!OptionalTag.complete)
                return offset;

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    /// <summary>
    /// Version and ContentInfoValue are required. OptionalData is decoded only when the byte after
    /// them is the SEQUENCE tag 0x30.
    /// </summary>
    internal sealed class AuthSafeEntry : Asn1Object
    {
        internal Asn1Int Version = new Asn1Int();
        internal ContentInfo ContentInfoValue = new ContentInfo();
        internal EncryptedContentData OptionalData = new EncryptedContentData();

        /// <summary>
        /// Remembers that the byte after ContentInfoValue was already inspected, so repeated decode
        /// calls do not repeat the peek.
        /// </summary>
        private bool optionalChecked = false;

        public AuthSafeEntry()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            Version.WriteContents(inner);
            ContentInfoValue.WriteContents(inner);
            if (OptionalData.IsFlagged())
            {
                OptionalData.WriteContents(inner);
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = Version.Decode(data, offset);
            if (!Version.complete)
                return offset;

            offset = ContentInfoValue.Decode(data, offset);
            if (!ContentInfoValue.complete)
                return offset;

            if (!this.optionalChecked)
            {
                // If the input ends right after ContentInfoValue, the method returns without the
                // end-of-contents step and leaves optionalChecked false.
                if (offset >= data.Length)
                    return offset;

                CheckOptionalData(data, offset);
            }

            if (OptionalData.IsFlagged())
            {
                offset = OptionalData.Decode(data, offset);
            }

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }

        private void CheckOptionalData(byte[] data, int offset)
        {
            if (ReadByte(data, offset) == 0x30)
                OptionalData.SetFlagged(true);
            this.optionalChecked = true;
        }
    }

    /// <summary>
    /// A SEQUENCE of a digest-algorithm-and-octets element, an octet string and an optional integer
    /// that is detected by its tag byte.
    /// </summary>
    internal sealed class EncryptedContentData : Asn1Object
    {
        internal DigestAlgorithmAndOctets EncryptedContentInfo = new DigestAlgorithmAndOctets();
        internal Asn1OctetString Version = new Asn1OctetString();
        internal Asn1Integer OptionalAttributes = new Asn1Integer();

        private bool optionalChecked = false;

        public EncryptedContentData()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            EncryptedContentInfo.WriteContents(inner);
            Version.WriteContents(inner);
            if (OptionalAttributes.IsFlagged())
            {
                OptionalAttributes.WriteContents(inner);
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = EncryptedContentInfo.Decode(data, offset);
            if (!EncryptedContentInfo.complete)
                return offset;

            offset = Version.Decode(data, offset);
            if (!Version.complete)
                return offset;

            if (!this.optionalChecked)
            {
                if (offset >= data.Length)
                    return offset;

                CheckOptionalAttributes(data, offset);
            }

            if (OptionalAttributes.IsFlagged())
            {
                offset = OptionalAttributes.Decode(data, offset);
            }

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }

        private void CheckOptionalAttributes(byte[] data, int offset)
        {
            // Sets the flag either way: true only when the next byte is 0x02, the INTEGER tag, and
            // false otherwise, which overrides any value set before decoding.
            OptionalAttributes.SetFlagged(ReadByte(data, offset) == 0x02);
            this.optionalChecked = true;
        }
    }

    /// <summary>
    /// A SEQUENCE OF ContentInfo. Writing throws CodedException 222 on the first child of another
    /// type, and decoding creates a ContentInfo for each element.
    /// </summary>
    internal sealed class ContentInfoList : Asn1Constructed
    {
        public ContentInfoList()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();
            int index = 0;

            while (index < this.children.Size())
            {
                if (!(this.children.ItemAt(index) is ContentInfo))
                    throw new CodedException(222, "Type validation error in ContentInfos.");
                ((ContentInfo)this.children.ItemAt(index)).WriteContents(inner);
                index++;
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override Asn1Object CreateChild()
        {
            return new ContentInfo();
        }
    }

    /// <summary>
    /// A SEQUENCE OF SafeContentsEntry with the same write-time type check and CodedException 222
    /// on a mismatch.
    /// </summary>
    internal sealed class SafeContentsList : Asn1Constructed
    {
        public SafeContentsList()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();
            int index = 0;

            while (index < this.children.Size())
            {
                if (!(this.children.ItemAt(index) is SafeContentsEntry))
                    throw new CodedException(222, "Type validation error in SafeContents.");
                ((SafeContentsEntry)this.children.ItemAt(index)).WriteContents(inner);
                index++;
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override Asn1Object CreateChild()
        {
            return new SafeContentsEntry();
        }
    }

    /// <summary>
    /// An OID followed by a [0] explicit wrapper and an optional SET of attributes. The OID chooses
    /// which object the wrapper's content is decoded into.
    /// </summary>
    internal sealed class SafeContentsEntry : Asn1Object
    {
        internal ContentTypeOid ContentTypeOid = new ContentTypeOid();
        internal Asn1ExplicitContainer ContentValue = new Asn1ExplicitContainer(0xa0);
        internal BagAttributeSet BagAttributeSet = new BagAttributeSet();

        private bool attributesChecked = false;

        public SafeContentsEntry()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            ContentTypeOid.WriteContents(inner);
            ContentValue.WriteContents(inner);
            if (BagAttributeSet.IsFlagged())
            {
                // 0x31 is the SET tag. It is applied again right before writing, and it is the
                // same byte CheckAttributeTag looks for when decoding.
                BagAttributeSet.SetTag(0x31);
                BagAttributeSet.WriteContents(inner);
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = ContentTypeOid.Decode(data, offset);
            if (!ContentTypeOid.complete)
                return offset;

            // One of the two known OIDs decodes the content as Pkcs7DataContent and the other as
            // SecretBagInfo. For any other OID the content is not decoded, and the offset stays at
            // the wrapper's start.
            if (ContentTypeOid.oidText.Equals("1.2.840.113549.1.12.10.1.2"))
            {
                offset = ContentValue.DecodeWith(data, offset, new Pkcs7DataContent());
                if (!ContentValue.complete)
                    return offset;
            }
            else if (ContentTypeOid.oidText.Equals("1.2.840.113549.1.12.10.1.3"))
            {
                offset = ContentValue.DecodeWith(data, offset, new SecretBagInfo());
                if (!ContentValue.complete)
                    return offset;
            }

            // Unlike the other optional checks in this file, reaching the end of input skips the
            // attribute check and still runs the end-of-contents step, leaving attributesChecked
            // false.
            if (offset < data.Length)
            {
                if (!this.attributesChecked)
                {
                    CheckAttributeTag(data, offset);
                }

                if (BagAttributeSet.IsFlagged())
                {
                    offset = BagAttributeSet.Decode(data, offset);
                }
            }

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }

        private void CheckAttributeTag(byte[] data, int offset)
        {
            // The flag is set both ways here, so a decode always replaces whatever presence value
            // the set had before.
            if (ReadByte(data, offset) == 0x31)
                BagAttributeSet.SetFlagged(true);
            else
                BagAttributeSet.SetFlagged(false);
            this.attributesChecked = true;
        }
    }
}
