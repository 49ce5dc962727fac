/*
 * Encodes and decodes nested ASN.1 BER structures: a content-info wrapper that picks a body parser
 * by object-identifier string, signed-data bodies with signer infos and certificate choices,
 * certificate-shaped sequences with public keys, and extensions with general names. Most types
 * work the same way. WriteContents writes the children in order into a fresh Asn1Reader and wraps
 * the block with the type's own tag. DecodeContent decodes the children in the same order and
 * stops early, returning the offset it reached, when a child is not complete, so the partly filled
 * object can continue on a later call. Optional members are detected once by peeking at the next
 * tag byte, and a checked flag remembers the result. An IBufferWriter handed to ContentInfo passes
 * down through SignedDataBody and WrappedContentInfo to BerOctetStringParser, which then streams
 * octet-string bytes to the writer instead of collecting them in content.
 */
namespace PaymentGateway {
    /// <summary>
    /// BerOctetStringParser class.
    /// </summary>
    internal sealed class BerOctetStringParser : Asn1OctetString {
        /// <summary>
        /// When non-null, every decoded chunk of octet bytes goes to this writer and content is
        /// left alone. BytesCopied counts the bytes of one primitive string already streamed when
        /// its content arrives over several DecodeContent calls.
        /// </summary>
        internal IBufferWriter Output=null;
        internal int BytesCopied=0;
// Constructors.

/// <summary>
/// BerOctetStringParser constructor.
/// </summary>
        public BerOctetStringParser() {
          // Tag 4 is the BER universal OCTET STRING tag; the parser accepts both primitive and
          // constructed (chunked) forms of it.
          tag=4;
        }
    
    
/// <summary>
/// BerOctetStringParser constructor.
/// </summary>
        public BerOctetStringParser(IBufferWriter writer) {
          tag=4;
          Output=writer;
          BytesCopied=0;
        }

    
        /// <summary>
        /// An empty string is not encoded through the base class. It is written as an empty
        /// constructed block with indefinite length instead.
        /// </summary>
        public override void WriteContents(Asn1Reader output)
        {
          // The constructed bit 32 is added to tag 4, giving 36, and SetPreferDefinite(false) asks
          // for indefinite-length form, so the block holds no chunks at all.
          if (content.Length==0) {
            Asn1Reader encoder=new Asn1Reader();
            encoder.SetPreferDefinite(false);
            encoder.SetTagNumber((tag | 32));
        
            output.WriteEncoded(encoder.BuildEncodedBlock());
          } else {
            base.WriteContents(output);
          }
        }
  

    
        /// <summary>
        /// Handles three cases in order: an indefinite-length constructed string read chunk by
        /// chunk, a definite-length string whose bytes are all present, and a definite primitive
        /// string streamed in pieces to Output. Any other case consumes nothing.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          int contentOffset;
          byte[] previous;
          int end;
          int count;
          // Indefinite length: the content is a run of nested chunks ending in an end-of-contents
          // marker, so each chunk header is decoded in turn.
          if (indefinite) {
            while (!this.complete) {
              headerRead=false;
              // DecodeHeader reads the chunk header into this object's own fields (rawTag,
              // contentLength, headerRead and the flags), so the chunk's values replace the outer
              // string's.
              contentOffset=DecodeHeader(data, offset);
              // Resetting indefinite after each chunk header keeps this loop in indefinite mode
              // even though the chunk's own header has just overwritten the flag.
              indefinite=true;
              if (this.complete) break;
              // The chunk header is not fully present. The offset of the chunk start is returned,
              // so the header is read again when more bytes arrive.
              if (!headerRead) {
                headerRead=true;
                return offset;
              }
  
              if (this.complete) break;
              // A chunk is taken only when its tag byte is positive and all of its content lies
              // inside data; otherwise the method returns at the chunk start.
              if ((rawTag > 0) && ((contentOffset + contentLength) < data.Length)) {
                if (Output!=null) {
                  Output.WriteBuffer(data, contentOffset, contentLength);
                } else {
                  // Append mode builds a new array from the old bytes followed by the chunk. For
                  // example, 10 bytes held plus a 6-byte chunk gives a 16-byte array, with the old
                  // bytes at 0 to 9 and the chunk at 10 to 15.
                  previous=BufferUtil.CloneOrNull(content);
                  content=new byte[previous.Length+contentLength];
                  TimeHelper.SafeCopy(previous, 0, content, 0, previous.Length);
                  TimeHelper.SafeCopy(data, contentOffset, content, previous.Length, contentLength);
                }
              
                // Moves past this chunk so that the next loop pass decodes the following chunk
                // header.
                offset=contentOffset+contentLength;
              } else {
                // The chunk is not all there yet, so the offset stays at its header and the whole
                // chunk is read again on the next call.
                return offset;
              }
            }
          } else
          if ((headerRead) && ((offset + contentLength) <= data.Length)) {
            // Bit 32 of the tag byte marks the constructed form: the content is a sequence of
            // nested chunks and not raw bytes.
            if ((rawTag & 32)==32) {
              // end is the first byte after this string, and it bounds the chunk loop so that
              // chunks never run into the following element.
              end=offset+contentLength;
              while ((!this.complete) && (offset < end)) {
                headerRead=false;
                contentOffset=DecodeHeader(data, offset);
                // Stops at completion, or at a chunk header that claims to reach past this
                // string's end.
                if ((this.complete) || (contentOffset > end)) {
                  break;
                }
                // An incomplete chunk header ends the loop. The string is still marked complete
                // below.
                if (!headerRead) {
                  headerRead=true;
                  break;
                }
              
                if ((rawTag > 0) && ((contentOffset + contentLength) <= data.Length)) {
                  if (Output!=null) {
                    Output.WriteBuffer(data, contentOffset, contentLength);
                  } else {
                    previous=BufferUtil.CloneOrNull(content);
                    content=new byte[previous.Length+contentLength];
                    TimeHelper.SafeCopy(previous, 0, content, 0, previous.Length);
                    TimeHelper.SafeCopy(data, contentOffset, content, previous.Length, contentLength);
                  }
                
                  offset=contentOffset+contentLength;
                } else {
                  break;
                }
              }
          
              // The string is marked complete and end is returned whatever the loop reached, so
              // the enclosing parser always continues right after this string.
              this.complete=true;
              return end;
            
            } else {
              // Primitive form: the whole content is one block, so it is streamed or copied in a
              // single step.
              if (Output!=null) {
                Output.WriteBuffer(data, offset, contentLength);
              } else {
                content=BufferUtil.CopyRange(data, offset, contentLength);
              }
              offset=offset+contentLength;
            }
          } else
          if ((headerRead) && (Output!=null)) {
            // count is the smaller of the bytes still owed and the bytes available. For example,
            // with contentLength 100, BytesCopied 0 and 40 bytes available, 40 are written; a
            // later call with 80 available writes min(60, 80) = 60, and BytesCopied reaches 100.
            count=System.Math.Min(contentLength-BytesCopied, data.Length-offset);
            Output.WriteBuffer(data, offset, count);
            offset=offset+count;
            BytesCopied=BytesCopied+count;
            // Until all contentLength bytes have been streamed, the method returns after each
            // piece without finishing the element.
            if (BytesCopied < contentLength) {
              return offset;
            }
          
          } else {
            // Header not read yet, or no Output for a partial primitive string: nothing is
            // consumed and the offset is returned unchanged.
            return offset;
          }
        
          // Every completed path except the definite constructed one ends here, through the base
          // end-of-contents handling.
          offset=DecodeEndOfContents(data, offset);
          return offset;
            
        }
    }

    /// <summary>
    /// ContentInfo class.
    /// </summary>
    internal sealed class ContentInfo : Asn1Object {
// Private Data
        private IBufferWriter bufferWriter;
// Fields
        internal Asn1ContentType ContentType= new Asn1ContentType();
        /// <summary>
        /// The content is an explicit [0] wrapper (160 is context-specific, constructed, number 0).
        /// Its flagged state records whether content follows the content type.
        /// </summary>
        internal Asn1ExplicitContainer Content= new Asn1ExplicitContainer(160);
        /// <summary>
        /// ContentInfo constructor.
        /// </summary>
        public ContentInfo() {
          // Tag 48 is the BER SEQUENCE tag, used by most types in this namespace.
          tag=48;
        }
    
    
    
        /// <summary>
        /// ContentInfo constructor.
        /// </summary>
        public ContentInfo(IBufferWriter writer) {
          // The writer is kept only to be passed into the body parser created in DecodeContent, so
          // octet content found deep inside can be streamed.
          bufferWriter=writer; tag=48;
        }
    
        /// <summary>
        /// Writes the content type and then, only if it is present, the [0] content, and wraps both
        /// in this object's SEQUENCE tag.
        /// </summary>
        public override void WriteContents(Asn1Reader output) { Asn1Reader encoder=new Asn1Reader();
          this.ContentType.WriteContents(encoder);
          if (Content.IsFlagged()) Content.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Reads the content type first, because its identifier string decides which parser reads
        /// the [0] content and whether there is any content at all.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=this.ContentType.Decode(data, offset);
          int contentOffset;
          // The content type is not fully decoded yet, so the method returns and waits for more
          // bytes.
          if (!this.ContentType.complete) return offset;

          // contentOffset is the number of bytes the content type takes, its header plus its
          // content, counted from the start of this sequence's content.
          contentOffset=(this.ContentType.headerSize + this.ContentType.contentLength);
          if (indefinite) {
            // Testing for the end-of-contents marker needs two bytes, so with fewer than two left
            // the method returns and tries again later.
            if ((offset+1) >= data.Length) return offset;
            // Two zero bytes right after the content type are the BER end-of-contents marker,
            // meaning the sequence holds no [0] content.
            if ((ReadByte(data, offset) == 0) && (ReadByte(data, (offset+1)) == 0)) {
              Content.SetFlagged(false);
            }
          } else if (contentOffset >= contentLength) {
            Content.SetFlagged(false);
          }
        
          if (Content.IsFlagged()) {
            // Exact string matches on the decoded identifier pick the body parser. Every branch
            // except ContentEnvelope passes bufferWriter on, and an identifier not listed throws
            // coded error 224 with the identifier in the message.
            if (this.ContentType.oidText.Equals("1.2.840.113549.1.7.3")) {
              offset=Content.DecodeWith(data, offset, new Asn1EnvelopedData(bufferWriter));
            } else
            if (this.ContentType.oidText.Equals("1.2.840.113549.1.7.2")) {
              offset=Content.DecodeWith(data, offset, new SignedDataBody(bufferWriter));
            } else
            if (this.ContentType.oidText.Equals("1.2.840.113549.1.7.1")) {
              offset=Content.DecodeWith(data, offset, new BerOctetStringParser(bufferWriter));
            } else
            if (this.ContentType.oidText.Equals("1.2.840.113549.1.9.16.1.9")) {
              offset=Content.DecodeWith(data, offset, new WrappedContentInfo(bufferWriter));
            } else
            if (this.ContentType.oidText.Equals("1.2.840.113549.1.7.6")) {
              offset=Content.DecodeWith(data, offset, new ContentEnvelope());
            } else {
              // Decoding stops here with an exception, leaving the object partly filled.
              throw new CodedException(224, "Unrecognized Content-Type object identifier " + this.ContentType.oidText);
            }
          }
        
          // When present content is incomplete, the method returns before the end-of-contents
          // step, so the sequence is not finished early.
          if ((Content.IsFlagged()) && (!Content.complete)) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// IntegerPair class.
    /// </summary>
    internal sealed class IntegerPair : Asn1Object {
        /// <summary>
        /// Two integers in a SEQUENCE. SubjectPublicKeyInfo fills one from the key bytes when the
        /// algorithm identifier selects this shape.
        /// </summary>
        internal Asn1RawInteger First= new Asn1RawInteger();
        internal Asn1RawInteger Second= new Asn1RawInteger();
        /// <summary>
        /// IntegerPair constructor.
        /// </summary>
        public IntegerPair() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          First.WriteContents(encoder);
          Second.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Each integer must finish before the next one starts, and an incomplete one returns the
        /// offset reached.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=First.Decode(data, offset);
          if (!First.complete) return offset;
          offset=Second.Decode(data, offset);
          if (!Second.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// PairSequence class.
    /// </summary>
    internal sealed class PairSequence : Asn1Object {
        /// <summary>
        /// Two UTC times in a SEQUENCE, always encoded and decoded in First then Second order.
        /// </summary>
        internal Asn1UtcTime First= new Asn1UtcTime();
        internal Asn1UtcTime Second= new Asn1UtcTime();
        /// <summary>
        /// NotBefore and NotAfter return the same objects as First and Second, so changes made
        /// through either name show up in the encoding.
        /// </summary>
        internal Asn1UtcTime NotBefore => First;
        internal Asn1UtcTime NotAfter => Second;
        /// <summary>
        /// PairSequence constructor.
        /// </summary>
        public PairSequence() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          First.WriteContents(encoder);
          Second.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=First.Decode(data, offset);
          if (!First.complete) return offset;
          offset=Second.Decode(data, offset);
          if (!Second.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// SubjectPublicKeyInfo class.
    /// </summary>
    internal sealed class SubjectPublicKeyInfo : Asn1Object {
        /// <summary>
        /// Algorithm and PublicKeyBits are the only parts written by WriteContents; PublicKey is
        /// filled only by DecodeContent.
        /// </summary>
        internal AlgorithmIdentifier Algorithm= new AlgorithmIdentifier();
        internal Asn1BitString PublicKeyBits= new Asn1BitString();
        /// <summary>
        /// After decoding, this holds a view of the key that depends on the algorithm identifier.
        /// It stays null until decoding gets past the bit string.
        /// </summary>
        internal Asn1Object PublicKey=null;
        internal AlgorithmIdentifier KeyAlgorithm => Algorithm;
        internal Asn1BitString KeyBits => PublicKeyBits;
        /// <summary>
        /// KeyValue reads and writes the same PublicKey field, so setting it replaces the decoded
        /// key object.
        /// </summary>
        internal Asn1Object KeyValue { get => PublicKey; set => PublicKey = value; }
        /// <summary>
        /// SubjectPublicKeyInfo constructor.
        /// </summary>
        public SubjectPublicKeyInfo() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          Algorithm.WriteContents(encoder);
          PublicKeyBits.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Decodes the algorithm and bit string, checks the bit string's leading byte, and then
        /// parses the remaining key bytes according to the algorithm identifier string.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=Algorithm.Decode(data, offset);
          if (!Algorithm.complete) return offset;
          offset=PublicKeyBits.Decode(data, offset);
          if (!PublicKeyBits.complete) return offset;
          byte[] bits=PublicKeyBits.content;
          // The first content byte of a BER bit string is its count of unused bits. Only 0 is
          // accepted here, and null or empty content is rejected with the same coded error 225.
          if ((bits == null) || (bits.Length == 0) || (bits[0] != 0)) {
            throw new CodedException(225, "Unrecognized public key format.");
          }
      
          // The key bytes are the bit string content without its leading byte. For example, 271
          // content bytes give a 270-byte key array.
          byte[] keyBytes=new byte[(bits.Length-1)];
          TimeHelper.SafeCopy(bits, 1, keyBytes, 0, keyBytes.Length);
          // Exact identifier matches pick the key shape: an IntegerPair, a single Asn1RawInteger,
          // or the bit string object itself. Any other identifier throws coded error 225.
          if (Algorithm.algorithm.oidText.Equals("1.2.840.113549.1.1.1")) {
            PublicKey=new IntegerPair();
            // The key is decoded from its own array starting at 0, apart from data. Its
            // completeness is not folded into this object's state.
            PublicKey.Decode(keyBytes, 0);
          } else if (Algorithm.algorithm.oidText.Equals("1.2.840.10040.4.1")) {
            PublicKey=new Asn1RawInteger();
            PublicKey.Decode(keyBytes, 0);
          } else if (Algorithm.algorithm.oidText.Equals("1.2.840.10045.2.1")) {
            // In this case PublicKey and PublicKeyBits are the same instance, so KeyValue still
            // holds the content including the leading zero byte.
            PublicKey=PublicKeyBits;
          } else {
            throw new CodedException(225, "Unrecognized public key format.");
          }
        
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// SignedData class.
    /// </summary>
    internal sealed class SignedData : Asn1Object {
    // Fields
        internal Asn1ExplicitContainer Version= new Asn1ExplicitContainer(160);
        /// <summary>
        /// The fields are listed in the order they are encoded and decoded, and each one after
        /// Version must complete before the next one starts.
        /// </summary>
        internal Asn1SetOfAlgorithms DigestAlgorithms= new Asn1SetOfAlgorithms();
        internal AlgorithmIdentifier EncapsulatedContent= new AlgorithmIdentifier();
        internal Asn1SetOf Certificates= new Asn1SetOf();
        internal PairSequence Crls= new PairSequence();
        internal Asn1SetOf SignerInfos= new Asn1SetOf();
        internal SubjectPublicKeyInfo KeyInfo= new SubjectPublicKeyInfo();
        /// <summary>
        /// Three optional trailing elements, tagged [1], [2] and [3] (161, 162, 163). They start
        /// unflagged and are turned on only when decoding finds their tag.
        /// </summary>
        internal Asn1EndOfContents OptionalCertificates= new Asn1EndOfContents();
        internal Asn1EndOfContents OptionalCrls= new Asn1EndOfContents();
        internal Asn1EndOfContents OptionalTail= new Asn1EndOfContents();
        // The TBSCertificate names its callers use for the fields above.
        internal Asn1ExplicitContainer VersionField => Version;
        internal Asn1SetOfAlgorithms SerialNumber => DigestAlgorithms;
        internal AlgorithmIdentifier SignatureAlgorithm => EncapsulatedContent;
        internal Asn1SetOf Issuer => Certificates;
        internal PairSequence Validity => Crls;
        internal Asn1SetOf Subject => SignerInfos;
        internal SubjectPublicKeyInfo SubjectPublicKey => KeyInfo;
        /// <summary>
        /// SubjectPublicKey and SubjectPublicKeyInfo both return the same KeyInfo object.
        /// </summary>
        internal SubjectPublicKeyInfo SubjectPublicKeyInfo => KeyInfo;
        internal Asn1EndOfContents ExtensionsField => OptionalTail;

        // Private data
        private bool optionalCertificatesChecked=false;
        /// <summary>
        /// The checked flags make sure each optional element's tag is peeked once. A resumed
        /// DecodeContent then keeps the earlier decision and does not test a byte that has moved
        /// on.
        /// </summary>
        private bool optionalCrlsChecked=false;
        private bool optionalTailChecked=false;

        /// <summary>
        /// SignedData constructor.
        /// </summary>
        public SignedData() {
          // Sets the outer SEQUENCE tag and the context tags of the optional trailers, and
          // switches the trailers off until decoding or a caller flags them.
          tag=48;
          OptionalCertificates.SetTag(161);
          OptionalCrls.SetTag(162);
          OptionalTail.SetTag(163);
          OptionalCertificates.SetFlagged(false);
          OptionalCrls.SetFlagged(false);
          OptionalTail.SetFlagged(false);
          // The explicit [0] version wraps an integer, so decoding Version reads an integer inside
          // the [0] header.
          Version.wrapped=new Asn1Int();
        }
    
        /// <summary>
        /// Writes the mandatory fields in order and the optional ones only when flagged. Each
        /// trailer's tag is set again right before it is written, so the written tag is always 161,
        /// 162 or 163.
        /// </summary>
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          if (this.Version.flagged) this.Version.WriteContents(encoder);
          DigestAlgorithms.WriteContents(encoder);
          EncapsulatedContent.WriteContents(encoder);
          Certificates.WriteContents(encoder);
          Crls.WriteContents(encoder);
          SignerInfos.WriteContents(encoder);
          KeyInfo.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          if (OptionalCertificates.IsFlagged()) { OptionalCertificates.SetTag(161); OptionalCertificates.WriteContents(encoder);}
          if (OptionalCrls.IsFlagged()) { OptionalCrls.SetTag(162); OptionalCrls.WriteContents(encoder);}
          if (OptionalTail.IsFlagged()) { OptionalTail.SetTag(163); OptionalTail.WriteContents(encoder);}
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        protected internal override int DecodeContent(byte[] data, int offset) {
          // The version test has to peek at the first byte, so with no byte left the method
          // returns at once.
          if (offset >= data.Length) return offset;
          // A first byte of 160 means an explicit [0] version is present. Any other byte marks
          // Version absent, and that byte then belongs to DigestAlgorithms.
          if (ReadByte(data, offset) == 160) offset=this.Version.Decode(data, offset);
          else this.Version.SetFlagged(false);
      
          offset=DigestAlgorithms.Decode(data, offset);
          if (!DigestAlgorithms.complete) return offset;
          offset=EncapsulatedContent.Decode(data, offset);
          if (!EncapsulatedContent.complete) return offset;
          offset=Certificates.Decode(data, offset);
          if (!Certificates.complete) return offset;
          offset=Crls.Decode(data, offset);
          if (!Crls.complete) return offset;
          offset=SignerInfos.Decode(data, offset);
          if (!SignerInfos.complete) return offset;
          offset=KeyInfo.Decode(data, offset);
          if (!KeyInfo.complete) return offset;
          // Each optional peek needs at least one byte. When data ends, the method returns and the
          // check is done on a later call.
          if (!optionalCertificatesChecked) {
            if (offset >= data.Length) return offset;
            CheckOptionalCertificates(data, offset);
          }
      
          if (OptionalCertificates.IsFlagged()) offset=OptionalCertificates.Decode(data, offset);
          if (!optionalCrlsChecked) {
            if (offset >= data.Length) return offset;
            CheckOptionalCrls(data, offset);
          }
      
          if (OptionalCrls.IsFlagged()) offset=OptionalCrls.Decode(data, offset);
          if (!optionalTailChecked) {
            if (offset >= data.Length) return offset;
            CheckOptionalTail(data, offset);
          }
      
          // The third trailer is the last element. After it, the sequence ends through the base
          // end-of-contents handling.
          if (OptionalTail.IsFlagged()) offset=OptionalTail.Decode(data, offset);
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }


		/// <summary>
		/// Only sets the flag when the tag matches. A different byte leaves the element unflagged,
		/// as the constructor set it.
		/// </summary>
		private void CheckOptionalCertificates(byte[] data, int offset) {
          if (ReadByte(data, offset)==161) {
            OptionalCertificates.SetFlagged(true);
          }
          optionalCertificatesChecked=true;
        }
    
		private void CheckOptionalCrls(byte[] data, int offset) {
          if (ReadByte(data, offset)==162) {
            OptionalCrls.SetFlagged(true);
          }
          optionalCrlsChecked=true;
        }
    
		private void CheckOptionalTail(byte[] data, int offset) {
          if (ReadByte(data, offset)==163) {
            OptionalTail.SetFlagged(true);
          }
          optionalTailChecked=true;
        }
    
    }

    /// <summary>
    /// SignedDataWrapper class.
    /// </summary>
    internal sealed class SignedDataWrapper : Asn1Object {
    // Static Data
        internal static char[] Buffer;
        // Fields
        internal SignedData SignedDataValue= new SignedData();
        /// <summary>
        /// Three parts in a SEQUENCE: a SignedData body, an algorithm identifier and a bit string.
        /// TbsCertificate and SignatureAlgorithm are other names for the first two.
        /// </summary>
        internal AlgorithmIdentifier DigestValue= new AlgorithmIdentifier();
        internal Asn1BitString ContentValue= new Asn1BitString();
        internal SignedData TbsCertificate => SignedDataValue;
        internal AlgorithmIdentifier SignatureAlgorithm => DigestValue;
    
        /// <summary>
        /// SignedDataWrapper constructor.
        /// </summary>
        public SignedDataWrapper() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          SignedDataValue.WriteContents(encoder);
          DigestValue.WriteContents(encoder);
          ContentValue.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Decodes the three parts strictly in order and returns early at the first one that is
        /// incomplete.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=SignedDataValue.Decode(data, offset);
          if (!SignedDataValue.complete) return offset;
          offset=DigestValue.Decode(data, offset);
          if (!DigestValue.complete) return offset;
          offset=ContentValue.Decode(data, offset);
          if (!ContentValue.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// PlainAlgorithmSequence class.
    /// </summary>
    internal sealed  class PlainAlgorithmSequence : AlgorithmIdentifier{
        /// <summary>
        /// Behaves exactly like AlgorithmIdentifier; only the type name differs.
        /// </summary>
        public PlainAlgorithmSequence() {
        }
    }

    /// <summary>
    /// EncapsulatedContentInfo class.
    /// </summary>
    internal sealed class EncapsulatedContentInfo : Asn1Object {
        /// <summary>
        /// An integer, a SignedDataWrapper and an Asn1EndOfContents element. All three are
        /// required, both when writing and when decoding.
        /// </summary>
        internal Asn1Int Version= new Asn1Int();
        internal SignedDataWrapper Content= new SignedDataWrapper();
        internal Asn1EndOfContents Attributes= new Asn1EndOfContents();
        /// <summary>
        /// EncapsulatedContentInfo constructor.
        /// </summary>
        public EncapsulatedContentInfo() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          Version.WriteContents(encoder);
          Content.WriteContents(encoder);
          Attributes.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Any incomplete part returns the offset reached without running the end-of-contents step.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=Version.Decode(data, offset);
          if (!Version.complete) return offset;
          offset=Content.Decode(data, offset);
          if (!Content.complete) return offset;
          offset=Attributes.Decode(data, offset);
          if (!Attributes.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// ExplicitContentInfo class.
    /// </summary>
    internal sealed class ExplicitContentInfo : Asn1Object {
        /// <summary>
        /// An EncapsulatedContentInfo followed by an algorithm identifier and a bit string.
        /// ExtendedCertificateOrCertificate uses this for its [0]-tagged alternative.
        /// </summary>
        internal EncapsulatedContentInfo ContentInfo= new EncapsulatedContentInfo();
        internal PlainAlgorithmSequence Placeholder= new PlainAlgorithmSequence();
        internal Asn1BitString Tail= new Asn1BitString();
        /// <summary>
        /// ExplicitContentInfo constructor.
        /// </summary>
        public ExplicitContentInfo() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          ContentInfo.WriteContents(encoder);
          Placeholder.WriteContents(encoder);
          Tail.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=ContentInfo.Decode(data, offset);
          if (!ContentInfo.complete) return offset;
          offset=Placeholder.Decode(data, offset);
          if (!Placeholder.complete) return offset;
          offset=Tail.Decode(data, offset);
          if (!Tail.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// ExtendedCertificateOrCertificate class.
    /// </summary>
    internal sealed class ExtendedCertificateOrCertificate : Asn1Generic {
        /// <summary>
        /// After a choice, only one of the two options is non-null. WriteContents writes whichever
        /// is set and prefers SignedDataOption if both are.
        /// </summary>
        internal SignedDataWrapper SignedDataOption=null;
        internal ExplicitContentInfo TaggedOption=null;
        /// <summary>
        /// Records that the first tag byte has already chosen the option, so the test is not
        /// repeated.
        /// </summary>
        private bool choiceMade=false;
        /// <summary>
        /// ExtendedCertificateOrCertificate constructor.
        /// </summary>
        public ExtendedCertificateOrCertificate() {
        }
    
        /// <summary>
        /// The choice writes no header of its own; the chosen option's own encoding is the whole
        /// output. With neither option set, coded error 226 is thrown.
        /// </summary>
        public override void WriteContents(Asn1Reader output) {
          if ((SignedDataOption==null) && (TaggedOption==null)) {
            throw new CodedException(226, "None of the choices were specified in ExtendedCertificateOrCertificate.");
          } else if (SignedDataOption!=null) {
            SignedDataOption.WriteContents(output);
          } else if (TaggedOption!=null) {
            TaggedOption.WriteContents(output);
          }
        
        }
    
        /// <summary>
        /// Overrides Decode itself, not DecodeContent, so no header is read here; the chosen option
        /// reads its own header and content.
        /// </summary>
        public override int Decode(byte[] data, int offset) {
          // A choice that is already complete consumes nothing and returns the offset unchanged.
          if (this.complete==true) return offset;
          SignedDataOption=null;
          TaggedOption=null;
          
          if (!choiceMade) {
            if (offset >= data.Length) return offset;
            // The first byte decides: 160, a context [0] constructed tag, selects
            // ExplicitContentInfo; 48, a SEQUENCE, selects SignedDataWrapper; any other byte
            // throws coded error 222.
            if (ReadByte(data, offset)==160) {
              TaggedOption=new ExplicitContentInfo();
              choiceMade=true;
            } else if (ReadByte(data, offset)==48) {
              SignedDataOption=new SignedDataWrapper();
              choiceMade=true;
            } else {
              throw new CodedException(222, "Unrecognized ASN type found in ExtendedCertificateOrCertificate."); 
            }
          }
        
          if (TaggedOption!=null) {
            offset=TaggedOption.Decode(data, offset);
            // Header size, content length and completion are copied from the chosen option, so
            // containers see this choice as an ordinary element of that size.
            headerSize=TaggedOption.headerSize;
            contentLength=TaggedOption.contentLength;
            this.complete=TaggedOption.complete;
          } else if (SignedDataOption!=null) {
            offset=SignedDataOption.Decode(data, offset);
            headerSize=SignedDataOption.headerSize;
            contentLength=SignedDataOption.contentLength;
            this.complete=SignedDataOption.complete;  
          }
        
          return offset;
        }
    }

    /// <summary>
    /// ExtendedCertificatesAndCertificates class.
    /// </summary>
    internal sealed class ExtendedCertificatesAndCertificates : Asn1Constructed {
    // Static Data
        internal static int[] Items;
        /// <summary>
        /// ExtendedCertificatesAndCertificates constructor.
        /// </summary>
        public ExtendedCertificatesAndCertificates() {
          // Tag 49 is the BER SET tag. SignedDataBody sets this tag to 160 afterwards, so it is
          // written there as an implicit [0] set.
          tag=49;
        }
    
        /// <summary>
        /// Writes every child in list order into one encoder, then wraps the result in this
        /// object's tag. A child that fails the type check throws coded error 222.
        /// </summary>
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          for (int index=0; index < this.children.Size(); index++) {
            if (!(this.children.ItemAt(index) is Asn1Object)) {
              throw new CodedException(222, "Type validation error in ExtendedCertificatesAndCertificates.");
            }
        
            ((ExtendedCertificateOrCertificate)this.children.ItemAt(index)).WriteContents(encoder);
          }
      
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Supplies the element type for each child that the base constructed type creates while
        /// decoding.
        /// </summary>
        protected internal override Asn1Object CreateChild() {
          return new ExtendedCertificateOrCertificate();
        }
    }

    /// <summary>
    /// DigestAlgorithmIdentifier class.
    /// </summary>
    internal sealed  class DigestAlgorithmIdentifier : AlgorithmIdentifier{
        /// <summary>
        /// Behaves exactly like AlgorithmIdentifier. The separate type exists so
        /// DigestAlgorithmIdentifiers can check its children by type.
        /// </summary>
        public DigestAlgorithmIdentifier() {
        }
    }

    /// <summary>
    /// DigestAlgorithmIdentifiers class.
    /// </summary>
    internal sealed class DigestAlgorithmIdentifiers : Asn1Constructed {
        /// <summary>
        /// DigestAlgorithmIdentifiers constructor.
        /// </summary>
        public DigestAlgorithmIdentifiers() {
          // A SET (tag 49) whose children must all be DigestAlgorithmIdentifier instances.
          tag=49;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          for (int index=0; index < this.children.Size(); index++) {
            // Any child of another type stops the write with coded error 222, before that child is
            // written.
            if (!(this.children.ItemAt(index) is DigestAlgorithmIdentifier)) {
              throw new CodedException(222, "Type validation error in DigestAlgorithmIdentifiers.");
            }
        
            ((DigestAlgorithmIdentifier)this.children.ItemAt(index)).WriteContents(encoder);
          }
      
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Decoding creates DigestAlgorithmIdentifier children, so decoded sets always pass the
        /// type check in WriteContents.
        /// </summary>
        protected internal override Asn1Object CreateChild() {
          return new DigestAlgorithmIdentifier();
        }
    }

    /// <summary>
    /// OctetStringPlaceholder class.
    /// </summary>
	internal sealed  class OctetStringPlaceholder : Asn1OctetString{
        /// <summary>
        /// Behaves exactly like Asn1OctetString; only the type name differs.
        /// </summary>
        public OctetStringPlaceholder() {
        }
    }

    /// <summary>
    /// OptionalAlgorithmSequence class.
    /// </summary>
	internal sealed  class OptionalAlgorithmSequence : AlgorithmIdentifier{
        /// <summary>
        /// Behaves exactly like AlgorithmIdentifier; only the type name differs.
        /// </summary>
        public OptionalAlgorithmSequence() {
        }
    }

    /// <summary>
    /// SignerInfo class.
    /// </summary>
    internal sealed class SignerInfo : Asn1Object {
        /// <summary>
        /// The fields in encoding order: version, signer identifier, digest algorithm, optional [0]
        /// signed attributes, algorithm, signature, and optional [1] unsigned attributes.
        /// </summary>
        internal Asn1Int Version= new Asn1Int();
        internal Asn1IssuerAndSerial SignerIdentifier= new Asn1IssuerAndSerial();
        internal DigestAlgorithmIdentifier DigestAlgorithm= new DigestAlgorithmIdentifier();
        internal Asn1ImplicitSet SignedAttributes= new Asn1ImplicitSet();
        internal OptionalAlgorithmSequence DigestEncryptionAlgorithm= new OptionalAlgorithmSequence();
        internal OctetStringPlaceholder Signature= new OctetStringPlaceholder();
        internal Asn1EndOfContents UnsignedAttributes= new Asn1EndOfContents();
        /// <summary>
        /// One-time markers for the two optional attribute peeks, kept across resumed DecodeContent
        /// calls.
        /// </summary>
        private bool signedAttributesChecked=false, unsignedAttributesChecked=false;

        /// <summary>
        /// SignerInfo constructor.
        /// </summary>
        public SignerInfo() {
          // Both attribute sets start absent with context tags 160 and 161. base.tag is used
          // because the class declares its own ReadByte and DecodeEndOfContents.
          base.tag=48;
          SignedAttributes.SetFlagged(false);
          UnsignedAttributes.SetFlagged(false);
          SignedAttributes.tag=160;
          UnsignedAttributes.tag=161;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          Version.WriteContents(encoder);
          SignerIdentifier.WriteContents(encoder);
          DigestAlgorithm.WriteContents(encoder);
          // Optional attribute sets are written only when flagged, and their tags are set again
          // just before writing.
          if (SignedAttributes.IsFlagged()) { SignedAttributes.SetTag(160); SignedAttributes.WriteContents(encoder);}
          DigestEncryptionAlgorithm.WriteContents(encoder);
          Signature.WriteContents(encoder);
          if (UnsignedAttributes.IsFlagged()) { UnsignedAttributes.SetTag(161); UnsignedAttributes.WriteContents(encoder);}
          encoder.SetTagNumber(base.tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Decodes the mandatory fields and uses one-byte peeks to decide whether each attribute
        /// set is present.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=Version.Decode(data, offset);
          if (!Version.complete) return offset;
          offset=SignerIdentifier.Decode(data, offset);
          if (!SignerIdentifier.complete) return offset;
          offset=DigestAlgorithm.Decode(data, offset);
          if (!DigestAlgorithm.complete) return offset;
          if (!signedAttributesChecked) {
            if (offset >= data.Length) return offset;
            // This calls the class's own ReadByte, which peeks at the byte and sets the
            // SignedAttributes flag instead of returning the byte.
            ReadByte(data, offset);
          }
      
          if (SignedAttributes.IsFlagged()) offset=SignedAttributes.Decode(data, offset);
          offset=DigestEncryptionAlgorithm.Decode(data, offset);
          if (!DigestEncryptionAlgorithm.complete) return offset;
          offset=Signature.Decode(data, offset);
          if (!Signature.complete) return offset;
          // Unsigned attributes are looked for only when a byte follows the signature. With no
          // byte left, their flag stays as it was and the sequence is ended.
          if (offset < data.Length) {
            if (!unsignedAttributesChecked) {
              // This calls the class's own void DecodeEndOfContents, which only peeks at a tag and
              // consumes no bytes.
              DecodeEndOfContents(data, offset);
            }
          
            if (UnsignedAttributes.IsFlagged()) offset=UnsignedAttributes.Decode(data, offset);
          }

          // The base method is named explicitly here because the class's own DecodeEndOfContents
          // hides it and does something else.
          offset=base.DecodeEndOfContents(data, offset);
          return offset;
        }

    	/// <summary>
    	/// Hides the base ReadByte. The flag is true only for a byte of exactly 160 and false for
    	/// anything else, and the check is then marked done.
    	/// </summary>
    	protected internal void ReadByte(byte[] data, int offset) {
          if (base.ReadByte(data, offset)==160) {
            SignedAttributes.SetFlagged(true);
          } else {
            SignedAttributes.SetFlagged(false);
          }
        
          signedAttributesChecked=true;
        }
    
	    protected internal void DecodeEndOfContents(byte[] data, int offset) {
          // Masking with 160 accepts any context-specific constructed tag. For example, 161 gives
          // 161 & 160 = 160, which flags the attributes, and 48 gives 32, which does not.
          if ((base.ReadByte(data, offset) & 160)==160) {
            UnsignedAttributes.SetFlagged(true);
          } else {
            UnsignedAttributes.SetFlagged(false);
          }
          unsignedAttributesChecked=true;
        }
    }

    /// <summary>
    /// SignerInfos class.
    /// </summary>
    internal sealed class SignerInfos : Asn1Constructed {
        /// <summary>
        /// SignerInfos constructor.
        /// </summary>
        public SignerInfos() {
          // A SET (tag 49) whose children must all be SignerInfo instances.
          tag=49;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          for (int index=0; index < this.children.Size(); index++) {
            // Any child of another type stops the write with coded error 222.
            if (!(this.children.ItemAt(index) is SignerInfo)) {
              throw new CodedException(222, "Type validation error in SignerInfos.");
            }
        
            ((SignerInfo)this.children.ItemAt(index)).WriteContents(encoder);
          }
      
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Decoding creates SignerInfo children, so decoded sets always pass the type check.
        /// </summary>
        protected internal override Asn1Object CreateChild() {
          return new SignerInfo();
        }
    }

    /// <summary>
    /// SignedDataBody class.
    /// </summary>
    internal sealed class SignedDataBody : Asn1Object {
        /// <summary>
        /// The fields in encoding order: version, digest algorithms, content info, optional [0]
        /// certificates, optional [1] CRLs, and signer infos.
        /// </summary>
        internal Asn1Int Version= new Asn1Int();
        internal DigestAlgorithmIdentifiers DigestAlgorithms= new DigestAlgorithmIdentifiers();
        internal ContentInfo ContentInfo= new ContentInfo();
        internal ExtendedCertificatesAndCertificates Certificates= new ExtendedCertificatesAndCertificates();
        internal Asn1EndOfContents Crls= new Asn1EndOfContents();
        internal SignerInfos SignerInfos= new SignerInfos() ;

        /// <summary>
        /// One-time markers for the certificate and CRL peeks, kept across resumed calls.
        /// </summary>
        private bool certificatesChecked=false, crlsChecked=false;

        /// <summary>
        /// SignedDataBody constructor.
        /// </summary>
        public SignedDataBody() {
          tag=48;
          // The certificate set is retagged as implicit [0] (160), and CRLs start absent.
          Certificates.tag=160;
          Crls.SetFlagged(false);
        }
    
        /// <summary>
        /// SignedDataBody constructor.
        /// </summary>
        public SignedDataBody(IBufferWriter writer) {
          // Replaces the default ContentInfo with one that carries the writer, so encapsulated
          // octet content can reach the writer while decoding.
          ContentInfo=new ContentInfo(writer);
          tag=48;
          Certificates.tag=160;
          Crls.SetFlagged(false);
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          // The version is set to 1 on every write, replacing any value kept from decoding.
          Version.IntValue=1;
          Version.WriteContents(encoder);
          DigestAlgorithms.WriteContents(encoder);
          ContentInfo.WriteContents(encoder);
          // Certificates are written only when flagged, under tag 160; CRLs only when flagged,
          // under tag 161.
          if (Certificates.IsFlagged()) { Certificates.SetTag(160); Certificates.WriteContents(encoder);}
          if (Crls.IsFlagged()) { Crls.SetTag(161); Crls.WriteContents(encoder);}
          SignerInfos.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Decodes the mandatory parts in order and peeks once each for the optional certificates
        /// and CRLs before the signer infos.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=Version.Decode(data, offset);
          if (!Version.complete) return offset;
          offset=DigestAlgorithms.Decode(data, offset);
          if (!DigestAlgorithms.complete) return offset;
          offset=ContentInfo.Decode(data, offset);
          if (!ContentInfo.complete) return offset;
          // The certificate peek needs a byte. When data ends, the method returns and the check
          // runs on a later call.
          if (!certificatesChecked) {
            if (offset >= data.Length) return offset;
            CheckCertificates(data, offset);
          }
      
          if (Certificates.IsFlagged()) offset=Certificates.Decode(data, offset);
          if (!crlsChecked) {
            if (offset >= data.Length) return offset;
            CheckCrls(data, offset);
          }
      
          // When CRLs are absent, the byte peeked at belongs to SignerInfos and is decoded there.
          if (Crls.IsFlagged()) offset=Crls.Decode(data, offset);
          offset=SignerInfos.Decode(data, offset);
          if (!SignerInfos.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    
        /// <summary>
        /// Sets the flag to whether the next byte is 160 and records that the check is done.
        /// </summary>
        private void CheckCertificates(byte[] data, int offset) {
          if (ReadByte(data, offset)==160) {
            Certificates.SetFlagged(true);
          } else {
            Certificates.SetFlagged(false);
          }
          certificatesChecked=true;
        }
    
        /// <summary>
        /// Sets the flag to whether the next byte is 161 and records that the check is done.
        /// </summary>
        private void CheckCrls(byte[] data, int offset) {
          if (ReadByte(data, offset)==161) {
            Crls.SetFlagged(true);
          } else {
            Crls.SetFlagged(false);
          }
          crlsChecked=true;
        }
    }

    /// <summary>
    /// EmptyOctets class.
    /// </summary>
    internal sealed  class EmptyOctets : Asn1OctetString{
        /// <summary>
        /// Behaves exactly like Asn1OctetString; only the type name differs.
        /// </summary>
        public EmptyOctets() {
        }
    }

    /// <summary>
    /// DigestAlgorithmAndOctets class.
    /// </summary>
    internal sealed class DigestAlgorithmAndOctets : Asn1Object {
    // Static Data
        internal static char[] Symbols;
        // Fields
        internal DigestAlgorithmIdentifier Algorithm= new DigestAlgorithmIdentifier();
        /// <summary>
        /// An algorithm identifier followed by an octet string. DigestAlgorithm and Digest return
        /// these same two objects.
        /// </summary>
        internal EmptyOctets OctetContent= new EmptyOctets();
        internal DigestAlgorithmIdentifier DigestAlgorithm => Algorithm;
        internal EmptyOctets Digest => OctetContent;
        /// <summary>
        /// DigestAlgorithmAndOctets constructor.
        /// </summary>
        public DigestAlgorithmAndOctets() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          Algorithm.WriteContents(encoder);
          OctetContent.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Decodes the algorithm before the octets and returns early if either one is incomplete.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=Algorithm.Decode(data, offset);
          if (!Algorithm.complete) return offset;
          offset=OctetContent.Decode(data, offset);
          if (!OctetContent.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// EmptyAlgorithm class.
    /// </summary>
    internal sealed  class EmptyAlgorithm : AlgorithmIdentifier{
        /// <summary>
        /// Behaves exactly like AlgorithmIdentifier; only the type name differs.
        /// </summary>
        public EmptyAlgorithm() {
        }
    }

    /// <summary>
    /// WrappedContentInfo class.
    /// </summary>
    internal sealed class WrappedContentInfo : Asn1Object {
        /// <summary>
        /// An integer, an algorithm identifier and a nested ContentInfo in a SEQUENCE.
        /// </summary>
        internal Asn1Int ContentType= new Asn1Int();
        internal EmptyAlgorithm Parameters= new EmptyAlgorithm();
        internal ContentInfo Content= new ContentInfo();
        /// <summary>
        /// WrappedContentInfo constructor.
        /// </summary>
        public WrappedContentInfo() {
          tag=48;
        }
    
        /// <summary>
        /// WrappedContentInfo constructor.
        /// </summary>
        public WrappedContentInfo(IBufferWriter writer) {
          tag=48;
          // The nested ContentInfo gets the same writer. Its content can again be a
          // WrappedContentInfo, so the writer is passed down through each level of nesting.
          Content=new ContentInfo(writer);
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          ContentType.WriteContents(encoder);
          Parameters.WriteContents(encoder);
          Content.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// The nested ContentInfo is decoded last and must complete before the wrapper ends.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=ContentType.Decode(data, offset);
          if (!ContentType.complete) return offset;
          offset=Parameters.Decode(data, offset);
          if (!Parameters.complete) return offset;
          offset=Content.Decode(data, offset);
          if (!Content.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// ContentEnvelope class.
    /// </summary>
    internal sealed class ContentEnvelope : Asn1Object {
        /// <summary>
        /// An integer followed by an Asn1Envelope in a SEQUENCE. ContentInfo creates it without a
        /// writer.
        /// </summary>
        internal Asn1Int ContentType= new Asn1Int();
        internal Asn1Envelope Envelope= new Asn1Envelope();
        /// <summary>
        /// ContentEnvelope constructor.
        /// </summary>
        public ContentEnvelope() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          ContentType.WriteContents(encoder);
          Envelope.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Decodes the integer and then the envelope, and returns early if either one is
        /// incomplete.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=ContentType.Decode(data, offset);
          if (!ContentType.complete) return offset;
          offset=Envelope.Decode(data, offset);
          if (!Envelope.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// CertificateExtension class.
    /// </summary>
    internal class CertificateExtension : Asn1Object {
        /// <summary>
        /// An extension identifier sequence and an octet-string value in a SEQUENCE. The class is
        /// not sealed, unlike its neighbours.
        /// </summary>
        internal ExtensionOidSequence ExtensionOid= new ExtensionOidSequence();
        internal Asn1OctetString ExtensionValue= new Asn1OctetString() ;
        /// <summary>
        /// CertificateExtension constructor.
        /// </summary>
        public CertificateExtension() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          ExtensionOid.WriteContents(encoder);
          ExtensionValue.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        /// <summary>
        /// Both parts must complete, in order, before the sequence ends.
        /// </summary>
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=ExtensionOid.Decode(data, offset);
          if (!ExtensionOid.complete) return offset;
          offset=ExtensionValue.Decode(data, offset);
          if (!ExtensionValue.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// ExtensionOidSequence class.
    /// </summary>
    internal sealed  class ExtensionOidSequence : AlgorithmIdentifier{
        /// <summary>
        /// Behaves exactly like AlgorithmIdentifier; only the type name differs.
        /// </summary>
        public ExtensionOidSequence() {
        }
    }

    /// <summary>
    /// Extension class.
    /// </summary>
    internal sealed class Extension : Asn1Object {
        
        /// <summary>
        /// Identifier, optional critical flag and value, in that order. Critical is a plain
        /// Asn1Object tagged 1, which is the BER BOOLEAN tag.
        /// </summary>
        internal Asn1ObjectIdentifier ExtensionId= new Asn1ObjectIdentifier();
        internal Asn1Object Critical= new Asn1Object();
        internal Asn1OctetString ExtensionBody= new Asn1OctetString();

        /// <summary>
        /// Records that the critical-flag peek is done, so a resumed decode keeps its first
        /// decision.
        /// </summary>
        private bool criticalChecked=false;

    
        /// <summary>
        /// Extension constructor.
        /// </summary>
        public Extension() {
          base.tag=48;
          // Tag 1 lets the generic Critical object encode and decode as a BOOLEAN.
          this.Critical.SetTag(1);
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          ExtensionId.WriteContents(encoder);
          // The critical flag is written only when flagged; otherwise the value follows the
          // identifier directly.
          if (this.Critical.IsFlagged()) this.Critical.WriteContents(encoder);
          ExtensionBody.WriteContents(encoder);
          encoder.SetTagNumber(base.tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=ExtensionId.Decode(data, offset);
          if (!ExtensionId.complete) return offset;
          // The peek needs a byte. With data exhausted, the method returns and checks again later.
          if (!criticalChecked) {
            if (offset >= data.Length) return offset;
            CheckCritical(data, offset);
          }
      
          // When Critical is absent, the peeked byte belongs to ExtensionBody and is decoded
          // there.
          if (this.Critical.IsFlagged()) offset=this.Critical.Decode(data, offset);
          offset=ExtensionBody.Decode(data, offset);
          if (!ExtensionBody.complete) return offset;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    
        /// <summary>
        /// Critical is present only when the next byte is exactly 1.
        /// </summary>
        private void CheckCritical(byte[] data, int offset) {
          if (ReadByte(data, offset)==1) {
            this.Critical.SetFlagged(true);
          } else {
            this.Critical.SetFlagged(false);
          }
        
          criticalChecked=true;
        }
    }

    /// <summary>
    /// Extensions class.
    /// </summary>
    internal sealed class Extensions : Asn1Constructed {
        /// <summary>
        /// Extensions constructor.
        /// </summary>
        public Extensions() {
          // A SEQUENCE (tag 48) of Extension elements. Any other child type stops WriteContents
          // with coded error 222.
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          for (int index=0; index < this.children.Size(); index++) {
            if (!(this.children.ItemAt(index) is Extension)) {
              throw new CodedException(222, "Type validation error in Extensions.");
            }
        
            ((Extension)this.children.ItemAt(index)).WriteContents(encoder);
          }
      
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Decoding creates Extension children, so decoded lists always pass the type check.
        /// </summary>
        protected internal override Asn1Object CreateChild() {
          return new Extension();
        }
    }

    /// <summary>
    /// GeneralNames class.
    /// </summary>
    internal sealed class GeneralNames : Asn1Constructed {
        /// <summary>
        /// GeneralNames constructor.
        /// </summary>
        public GeneralNames() {
          // A SEQUENCE of GeneralName elements. Any child that is not a GeneralName stops the
          // write with coded error 222.
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          for (int index=0; index < this.children.Size(); index++) {
            if (!(this.children.ItemAt(index) is GeneralName)) {
              throw new CodedException(222, "Type validation error in Extensions.");
            }
        
            ((GeneralName)this.children.ItemAt(index)).WriteContents(encoder);
          }
      
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Each decoded child is a GeneralName, which picks its own alternative from its first tag
        /// byte.
        /// </summary>
        protected internal override Asn1Object CreateChild() {
          return new GeneralName();
        }
    }

    /// <summary>
    /// GeneralName class.
    /// </summary>
    internal sealed class GeneralName : Asn1Object {
        /// <summary>
        /// Value holds the name in text form, and TagNumber holds the low four bits of the tag,
        /// which pick the alternative.
        /// </summary>
        internal string Value="";
        internal int TagNumber=0;
        /// <summary>
        /// GeneralName constructor.
        /// </summary>
        public GeneralName() {
          // The tag defaults to 160. Decode overwrites it with the context-specific tag it finds.
          tag=160;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          encoder.SetTagNumber(tag);
          // The low four bits of the tag choose the alternative. For example, tag 130 gives 130 &
          // 0x0f = 2.
          TagNumber=(tag & 0x0f);
          switch ((tag & 0x0f)) {
            case 6:  // uniformResourceIdentifier [6] IA5String,
            case 2:  // dNSName [2] IA5String,
            case 1:  // rfc822Name [1] IA5String,
                // Alternatives 1, 2 and 6 write the string's bytes as the raw content.
                encoder.WriteRaw(BufferUtil.ToBytes(Value));
                break;
            case 7:  // iPAddress[7] OCTET STRING,
                // Alternative 7 needs exactly four dot-separated parts; any other count throws.
                // int.Parse throws on a part that is not a number.
                string[] parts=BufferUtil.Split(Value, ".");
                if (parts.Length!=4) {
                  throw new CodedException(Value + " not supported");
                }
                byte[] address=new byte[4];
                address[0]=(byte)(int.Parse(parts[0]) & 0xff);
                address[1]=(byte)(int.Parse(parts[1]) & 0xff);
                address[2]=(byte)(int.Parse(parts[2]) & 0xff);
                address[3]=(byte)(int.Parse(parts[3]) & 0xff);
                encoder.WriteRaw(address);
                break;
            // Alternatives 0 and 8, and every other value, throw when writing.
            case 0:  // otherName	[0] IMPLICIT OtherName,
                throw new CodedException("SubjectAltName:" + tag + " not supported.");
            case 8:  // registeredID				[8] OBJECT IDENTIFIER }
            default:
                throw new CodedException("SubjectAltName:" + tag + " not supported.");
          }
      
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Overrides Decode itself: the element for the chosen alternative reads the header and
        /// content, and this object copies the result into Value.
        /// </summary>
        public override int Decode(byte[] data, int offset) {
          if (offset >= data.Length) return offset;
          int start=offset;
          Asn1Object element=null;
          // The low four bits of the first byte pick the element type. Values other than 0, 1, 2,
          // 6 and 7 throw coded error 446.
          int tagNumber=ReadByte(data, offset) & 15;
          TagNumber=tagNumber;
          switch (tagNumber) {
            case 0:
                element=new OtherName();
                break;
            case 1:
                element=new Asn1Ia5String();
                break;
            case 2:
                element=new Asn1Ia5String();
                break;
            case 6:
                element=new Asn1Ia5String();
                break;
            case 7:
                element=new Asn1OctetString();
                break;
            default:
                throw new CodedException(446, "Error decoding.");
          }
      
          // The stored tag becomes the context-specific class bit 128 plus the number. For
          // example, a first byte of 0xA0 gives 128, and 0x87 gives 135.
          tag=tagNumber | 128;
          // The element takes the exact byte it will meet, so its header check accepts the
          // implicit context tag in place of its universal one.
          element.SetTag(ReadByte(data, offset));
          offset=element.Decode(data, offset);
          // An incomplete element returns the start offset, so the whole name is decoded again
          // from its first byte on a later call.
          if (!element.complete) return start;
          if ((tagNumber==0) && ((OtherName)element).OtherNameOid.oidText.Equals("1.3.6.1.4.1.311.20.2.3")) {
            byte[] nameBytes=((OtherName)element).OtherNameValue.wrapped.content;
            int length=0;
            // For this other-name identifier, the text ends at the first zero byte, or at the end
            // of the bytes if there is no zero.
            for (length=0; ((length < nameBytes.Length) && (nameBytes[length]!=0)); length++) { }
            Value=BufferUtil.GetStringRange(nameBytes, 0, length);
        
          } else if (tagNumber==7) {
            if (element.content.Length!=4) {
              throw new CodedException(446, "Error decoding."); 
            }
        
            Value=(element.content[0] & 0xff) + "." + (element.content[1] & 0xff) + "." + (element.content[2] & 0xff) + "." + (element.content[3] & 0xff);
          } else {
            Value=BufferUtil.GetString(element.content);
            
          }
      
          // The element's size is copied so that containers advance past this name as though it
          // were the element itself.
          headerSize=element.headerSize; contentLength=element.contentLength;
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// OtherName class.
    /// </summary>
    internal sealed class OtherName : Asn1Object {
    // Fields
        internal Asn1ObjectIdentifier OtherNameOid= new Asn1ObjectIdentifier() ;
        /// <summary>
        /// Explicit [0] wrapper for the value. It is decoded only for one identifier string.
        /// </summary>
        internal Asn1ExplicitContainer OtherNameValue= new Asn1ExplicitContainer(160);
        /// <summary>
        /// OtherName constructor.
        /// </summary>
        public OtherName() {
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          OtherNameOid.WriteContents(encoder);
          OtherNameValue.WriteContents(encoder);
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }
    
        protected internal override int DecodeContent(byte[] data, int offset) {
          offset=OtherNameOid.Decode(data, offset);
          if (!OtherNameOid.complete) return offset;
          // For this identifier the value is decoded as a UTF-8 string inside the [0] wrapper. For
          // any other identifier the value is not decoded here.
          if (OtherNameOid.oidText.Equals("1.3.6.1.4.1.311.20.2.3")) {
            offset=OtherNameValue.DecodeWith(data, offset, new Asn1Utf8String());
            if (!OtherNameValue.complete) return offset;
          }
        
          offset=DecodeEndOfContents(data, offset);
          return offset;
        }
    }

    /// <summary>
    /// ExtKeyUsage class.
    /// </summary>
    internal sealed class ExtKeyUsage : Asn1Constructed {
        /// <summary>
        /// ExtKeyUsage constructor.
        /// </summary>
        public ExtKeyUsage() {
          // A SEQUENCE of object identifiers. Any other child type stops WriteContents with coded
          // error 222.
          tag=48;
        }
    
        public override void WriteContents(Asn1Reader output) {
          Asn1Reader encoder=new Asn1Reader();
          for (int index=0; index < this.children.Size(); index++) {
            if (!(this.children.ItemAt(index) is Asn1ObjectIdentifier)) {
              throw new CodedException(222, "Type validation error in ExtKeyUsage.");
            }
        
            ((Asn1ObjectIdentifier)this.children.ItemAt(index)).WriteContents(encoder);
          }
      
          encoder.SetTagNumber(tag);
          output.WriteEncoded(encoder.BuildEncodedBlock());
        }

        /// <summary>
        /// Decoding creates Asn1ObjectIdentifier children, so decoded lists always pass the type
        /// check.
        /// </summary>
        protected internal override Asn1Object CreateChild() {
          return new Asn1ObjectIdentifier();
        }
    }
}
