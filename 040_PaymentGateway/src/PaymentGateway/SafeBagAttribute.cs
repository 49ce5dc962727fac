/*
 * Supplies the element types used inside safe-contents entries: thin subclasses of OID, attribute,
 * integer and octet-string types, a SET of attributes, and SEQUENCEs built from them.
 * SecretBagInfo reads an OID first and decodes its [0] wrapper as a SecretValue only when that OID
 * matches one specific value. BagAttributeSet writes only SafeBagAttribute children and creates a
 * SafeBagAttribute for each element it decodes. Pkcs7DataContent adds no fields and only renames
 * two members it inherits.
 */
namespace PaymentGateway
{
    using System;

    internal sealed class ContentTypeOid : Asn1ObjectIdentifier
    {
        public ContentTypeOid()
        {
        }
    }

    internal sealed class SafeBagAttribute : Asn1Attribute
    {
        public SafeBagAttribute()
        {
        }
    }

    internal sealed class BagAttributeSet : Asn1Constructed
    {
        public BagAttributeSet()
        {
            // 0x31 is the SET tag. SafeContentsEntry treats this byte as the sign that the
            // attribute set is present.
            this.tag = 0x31;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();
            int index = 0;

            // Children are written in list order. The first child that is not a SafeBagAttribute
            // throws CodedException 222, and an empty set still yields a SET with no content.
            while (index < this.children.Size())
            {
                if (!(this.children.ItemAt(index) is SafeBagAttribute))
                    throw new CodedException(222, "Type validation error in PKCS12AttrSet.");
                ((SafeBagAttribute)this.children.ItemAt(index)).WriteContents(inner);
                index++;
            }

            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override Asn1Object CreateChild()
        {
            return new SafeBagAttribute();
        }
    }

    internal sealed class Pkcs7DataContent : CertificateExtension
    {
        /// <summary>
        /// EncryptionAlgorithm and EncryptedData return whatever the inherited ExtensionOid and
        /// ExtensionValue hold, so reading or changing through either name reaches the same
        /// objects.
        /// </summary>
        internal ExtensionOidSequence EncryptionAlgorithm => ExtensionOid;
        internal Asn1OctetString EncryptedData => ExtensionValue;
        public Pkcs7DataContent()
        {
        }
    }

    /// <summary>
    /// A SEQUENCE of an octet string followed by an integer. Both are required and are read in that
    /// order.
    /// </summary>
    internal sealed class VersionedSafeInfo : Asn1Object
    {
        internal Asn1OctetString Version = new Asn1OctetString();
        internal Asn1Integer SafeInfoValue = new Asn1Integer();

        public VersionedSafeInfo()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            Version.WriteContents(inner);
            this.SafeInfoValue.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = Version.Decode(data, offset);
            if (!Version.complete)
                return offset;

            offset = this.SafeInfoValue.Decode(data, offset);
            if (!this.SafeInfoValue.complete)
                return offset;

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    /// <summary>
    /// A SEQUENCE of an OID followed by a [0] explicit wrapper whose contents are decoded only for
    /// a recognised OID.
    /// </summary>
    internal sealed class SecretBagInfo : Asn1Object
    {
        internal SecretOid SecretOid = new SecretOid();
        internal Asn1ExplicitContainer SecretValueWrapper = new Asn1ExplicitContainer(0xa0);

        public SecretBagInfo()
        {
            this.tag = 0x30;
        }

        public override void WriteContents(Asn1Reader output)
        {
            Asn1Reader inner = new Asn1Reader();

            this.SecretOid.WriteContents(inner);
            SecretValueWrapper.WriteContents(inner);
            inner.SetTagNumber(this.tag);
            output.WriteEncoded(inner.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset)
        {
            offset = this.SecretOid.Decode(data, offset);
            if (!this.SecretOid.complete)
                return offset;

            // For any other OID the wrapper is not decoded, so the end-of-contents step runs at
            // the offset where the wrapper begins.
            if (this.SecretOid.oidText.Equals("1.2.840.113549.1.9.22.1"))
            {
                offset = SecretValueWrapper.DecodeWith(data, offset, new SecretValue());
                if (!SecretValueWrapper.complete)
                    return offset;
            }

            offset = DecodeEndOfContents(data, offset);
            return offset;
        }
    }

    internal sealed class SecretOid : Asn1ObjectIdentifier
    {
        public SecretOid()
        {
        }
    }

    /// <summary>
    /// Adds nothing to Asn1OctetString. It is the object handed to DecodeWith when the secret OID
    /// matches.
    /// </summary>
    internal sealed class SecretValue : Asn1OctetString
    {
        public SecretValue()
        {
        }
    }
}
