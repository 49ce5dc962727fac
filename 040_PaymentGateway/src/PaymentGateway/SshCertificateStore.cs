/*
 * Reads key and certificate material out of one byte buffer and answers queries about it. Write
 * records the passphrase and format id, then Load picks a parser from the data and the store type:
 * PEM blocks, SSH public key lines, PPK text, XML key values or a single DER certificate. Load
 * fills Entries with certificates and sets Key and KeyBlob. If it finds a private key but no
 * certificate, it adds a self-signed certificate for that key. Search, GetReader, GetBytesText and
 * ListItems then look through Entries by subject, issuer and serial, or DER bytes, so Write must
 * run before them. The store-writing and handle members throw code 702.
 */
using System;
using System.IO;
using System.Text;
namespace PaymentGateway
{
	internal class SshCertificateStore : ChannelState, IClientSession
	{
		
		/// <summary>
		/// The one key decoded from the data. Each key block that Load decodes replaces it, so with
		/// several key blocks the last one wins. GetStatus, GetNamedItem, FindValue, HasValue and
		/// GetReader all read it.
		/// </summary>
		protected internal CryptoKeyBase Key = null;
		
		/// <summary>
		/// Passed to every key constructor as its comment; this class never changes it from the
		/// empty string.
		/// </summary>
		protected internal string Comment = "";
		
		/// <summary>
		/// Set by Write before parsing starts. It decrypts private keys, and its presence also
		/// makes an unlabeled PEM block count as private rather than public.
		/// </summary>
		protected internal string Passphrase = "";
		
		/// <summary>
		/// Holds CertificateEntry objects. Load only appends to it and never clears it, so calling
		/// Write again adds to the entries already loaded.
		/// </summary>
		protected internal ObjectList Entries = new ObjectList();
		
		/// <summary>
		/// Set by Search to the subject of the certificate it found; it is not touched when Search
		/// reports on a key.
		/// </summary>
		protected internal string Subject = "";
		
		protected internal int FormatId = 0;
		
		/// <summary>
		/// The encoded bytes of the CertificateInfo that the last Search built, whether that came
		/// from the key branch or the certificate branch.
		/// </summary>
		protected internal byte[] ExportedData = ChannelState.EmptyBytes;
		
		protected internal byte[] RawData = ChannelState.EmptyBytes;
		
		/// <summary>
		/// The public key as loaded: the whole matched PEM block text, or the raw SSH key bytes.
		/// When it is non-empty, Search reports on the key instead of on any certificate.
		/// </summary>
		protected internal byte[] KeyBlob = ChannelState.EmptyBytes;
		
		/// <summary>
		/// Keeps the outer text for store types whose data Load decodes before parsing. It stays
		/// null for the other types and is cleared by Commit.
		/// </summary>
		protected internal string SourceText = null;
		
		
		/// <summary>
		/// Leaves every field at its initializer; nothing is loaded until Write is called.
		/// </summary>
		protected internal SshCertificateStore() : base(new object())
		{
		}
		
		
		/// <summary>
		/// Passphrase must be set before Load runs, because Load reads it both to classify
		/// unlabeled PEM blocks and to decrypt keys. If Load throws CodedException 271, any entries
		/// or key it already added stay in place.
		/// </summary>
		public virtual void Write(int storeType, byte[] data, string password)
		{
			
			Passphrase = password;
			FormatId = storeType;
			
			this.Load(storeType, data);
		}
		
		
		public virtual void Commit()
		{
			
			// Clears only the saved source text; Key, KeyBlob and Entries are kept.
			SourceText = null;
		}
		
		
		/// <summary>
		/// Parses data according to storeType and adds to the store's state. The PEM regex is tried
		/// first for every type. Only when it does not match does storeType pick the SSH, PPK, XML
		/// or raw-certificate branch. A type with no branch of its own throws.
		/// </summary>
		private void Load(int storeType, byte[] data)
		{
			
			string text = BufferUtil.GetString(data);
			
			// For these five types the buffer holds an outer encoding. The text is saved in
			// SourceText, decoded with ReadAllBytes and turned back into text, so the regexes
			// below see the inner content.
			if (storeType == 6 || storeType == 8 || storeType == 13 || storeType == 14 || storeType == 16)
			{
				
				SourceText = text;
				
				data = KeyFormatUtil.ReadAllBytes(text);
				
				text = BufferUtil.GetString(data);
			}
			
			// Empty text returns without an error and without changing any state, so the
			// self-signed step at the end is skipped too.
			if (BufferUtil.IsEmpty(text))
			{
				
				return;
			}
			
			// Taken before parsing so the final step can tell whether this call added a
			// certificate.
			int entryCount = Entries.Size();
			
			MatchReplacer match = KeyFormatUtil.PemBlockRegex.Match(text);
			
			if (match.HasMatch())
			{
				
				do 
				{
					string block = match.GetGroup(0);
					string label = match.GetGroup(3);
					string typeLabel = match.GetGroup(5);
					string keyKind = match.GetGroup(7);
					string headers = match.GetGroup(8);
					string body = match.GetGroup(9);
					// Handles a block with no label. Types 6 to 9 are rejected. For types 10 and
					// 13 the type label is built from the captured key kind before that kind is
					// overwritten. Example: type 13 with group 7 "PUBLIC" gives "SSH2 PUBLIC". The
					// kind then becomes PRIVATE if a passphrase is set and PUBLIC if not.
					if ((object) label == null || label.Length == 0)
					{
						
						switch (storeType)
						{
							case 6:  case 7:  case 8:  case 9: 
								throw new CodedException(271, "Cannot open certificate store: public key encoding method is unknown.");
								
							case 10:  case 13: 
								typeLabel = "SSH2 " + keyKind;
								break;
							
						}
						
						if ((object) Passphrase != null && Passphrase.Length > 0)
						{
							keyKind = "PRIVATE";
						}
						else
						{
							keyKind = "PUBLIC";
						}
					}
					
					// A CERTIFICATE label becomes a certificate entry; any other label is decoded
					// as a key.
					if ((object) label != null && BufferUtil.EqualsIgnoreCase(label, "CERTIFICATE"))
					{
						
						CertificateEntry entry = new CertificateEntry();
						entry.Certificate = ParseCertificate(KeyFormatUtil.EnsureSignPrefix(BufferUtil.ToBytes(body)));
						entry.Name = GetSubject(entry.Certificate);
						Entries.Add(entry);
					}
					else
					{
						
						// Stores the whole matched block, not just its body. Search later runs the
						// PEM regex on KeyBlob again to tell this form apart from raw SSH bytes.
						if (BufferUtil.EqualsIgnoreCase(keyKind, "PUBLIC"))
						{
							
							this.KeyBlob = BufferUtil.ToBytes(block);
						}
						
						this.Key = DecodePemKey(body, Passphrase, headers, keyKind, typeLabel, Comment);
					}
					
				}
				while (match.MoveNext());
			}
			else if (storeType == 8 || storeType == 9)
			{
				
				try
				{
					
					CertificateEntry entry = new CertificateEntry();
					entry.Certificate = ParseCertificate(KeyFormatUtil.EnsureSignPrefix(data));
					entry.Name = GetSubject(entry.Certificate);
					Entries.Add(entry);
				}
				catch (CodedException ex)
				{
					throw new CodedException(ex, 271, "Invalid certificate.");
				}
			}
			else if (storeType == 13 || storeType == 10)
			{
				
				// If the SSH public key line pattern matches, group 2 of the match is turned into
				// the key bytes. Otherwise the buffer is used as it stands.
				match = KeyFormatUtil.SshPublicKeyRegex.Match(text);
				
				if (match.HasMatch())
				{
					text = match.GetGroup(2);
					data = BufferUtil.ToBytes(text);
				}
				
				this.KeyBlob = data;
				// Decoded as an SSH2 public key, with no password or headers.
				this.Key = DecodeKey(data, "", "", "PUBLIC", "SSH2 PUBLIC", Comment);
			}
			else if (storeType == 14 || storeType == 15)
			{
				
				// A PPK store must match the PuTTY key pattern; if it does not, Load throws.
				match = KeyFormatUtil.PuttyKeyRegex.Match(text);
				
				if (match.HasMatch())
				{
					
					this.Key = ParsePuttyKey(match, Passphrase, Comment);
				}
				else
				{
					throw new CodedException(271, "Cannot open certificate store: PPK encoding method is unknown.");
				}
			}
			else if (storeType == 16 || storeType == 17)
			{
				
				// This substring check is the only test that the text is XML key data. Anything
				// without one of the three element names is rejected.
				if (text.IndexOf("DSAKeyValue") >= 0 || text.IndexOf("RSAKeyValue") >= 0 || text.IndexOf("X509Data") >= 0)
				{
					
					MarkupParser parser = new MarkupParser(null, new object());
					parser.SetBuildTree(true);
					parser.WriteString(text);
					ObjectList keys;
					keys = new ObjectList();
					// Certificates found in the tree go straight into Entries; keys are collected
					// in the local list.
					ParseXmlKeys(parser.DomCurrent, Comment, Entries, keys);
					
					if (Entries.Size() <= 0 && keys.Size() <= 0)
					{
						throw new CodedException(271, "Cannot open certificate store: XML encoding method is unknown.");
					}
					
					if (keys.Size() > 0)
					{
						// Only the first key found in document order becomes Key; any later keys
						// in the list are ignored.
						this.Key = (CryptoKeyBase) keys.ItemAt(0);
					}
				}
				else
				{
					
					string message = "Cannot open certificate store: XML encoding method is unknown.";
					throw new CodedException(271, message);
				}
				
			}
			else
			{
				
				// Also reached by types 6 and 7 when no PEM block matched, since those types have
				// no other branch.
				string message = "Cannot open certificate store: could not read store data.";
				throw new CodedException(271, message);
			}
			
			// Adds a self-signed certificate only when this call added no certificate and the
			// loaded key has a private part. A public-only key or a store that already has a
			// certificate gets none. This is the only place in the class that sets HasPrivateKey.
			if (Entries.Size() == entryCount && this.Key != null && this.Key.GetPrivateKey() != null)
			{
				
				CertificateEntry entry = new CertificateEntry();
				entry.Certificate = CreateSelfSignedCertificate(this.Key);
				entry.Name = GetSubject(entry.Certificate);
				entry.HasPrivateKey = true;
				
				Entries.Add(entry);
			}
			
		}
		
		
		/// <summary>
		/// Builds the signing parameters from the key's private and public parts and creates a
		/// certificate for them. The subject name carries a fresh id from BufferUtil.NewId.
		/// </summary>
		private static ExtendedCertificateOrCertificate CreateSelfSignedCertificate(CryptoKeyBase key)
		{
			
			ExtendedCertificateOrCertificate certificate = new ExtendedCertificateOrCertificate();
			
			object parameters = null;
			
			// Key type 2 uses DSA parameters; every other key type is treated as RSA.
			if (key.GetKeyType() == 2)
			{
				parameters = KeyFormatUtil.BuildDsaParameters((IBlockReader) key.GetPrivateKey(), (IBlockWriter) key.GetPublicKey());
			}
			else
			{
				parameters = KeyFormatUtil.BuildRsaParameters((IBlockSource) key.GetPrivateKey(), (IBlockCursor) key.GetPublicKey());
			}
			
			try
			{
				
				certificate.SignedDataOption = KeyFormatUtil.CreateCertificate(parameters, "CN=pem_key_" + BufferUtil.NewId(), 1, 365, null, null, "SHA1");
			}
			catch (System.Security.Cryptography.CryptographicException ex)
			{
				// Wraps a cryptography failure in a CodedException so callers only ever see one
				// exception type.
				throw new CodedException(ex);
			}
			
			return certificate;
		}
		
		
		private static ExtendedCertificateOrCertificate ParseCertificate(byte[] data)
		{
			
			ExtendedCertificateOrCertificate certificate = new ExtendedCertificateOrCertificate();
			// Decoding errors are not caught here; they reach the caller.
			certificate.DecodeRequired(data);
			return certificate;
		}
		
		
		/// <summary>
		/// Walks the XML tree depth-first. It adds certificate entries to certificates and key
		/// objects to keys. When a node matches X509Data, RSAKeyValue or DSAKeyValue, its children
		/// are not searched further; only other nodes recurse.
		/// </summary>
		private static void ParseXmlKeys(XPathNode node, string comment, ObjectList certificates, ObjectList keys)
		{
			
			if (node == null)
			{
				return;
			}
			
			if (node.MatchesName("X509Data"))
			{
				
				// Only the child that FindChild returns is read. An X509Data element without an
				// X509Certificate child adds nothing.
				XPathNode certificateNode = node.FindChild("X509Certificate");
				
				if (certificateNode != null)
				{
					
					CertificateEntry entry = new CertificateEntry();
					entry.Certificate = ParseCertificate(BufferUtil.FromBase64(certificateNode.GetValue()));
					entry.Name = GetSubject(entry.Certificate);
					
					certificates.Add(entry);
				}
				
			}
			else if (node.MatchesName("RSAKeyValue"))
			{
				
				// Each recognized child element is base64-decoded into the matching parameter.
				// Unknown children are skipped, and missing parameters stay null; the key object
				// receives them that way.
				System.Security.Cryptography.RSAParameters rsaParameters = new System.Security.Cryptography.RSAParameters();
				
				for (int index = 0; index < node.GetChildCount(); index++)
				{
					
					XPathNode child = node.GetChildAt(index);
					if (child.MatchesName("Modulus"))
						rsaParameters.Modulus = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("Exponent"))
						rsaParameters.Exponent = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("D"))
						rsaParameters.D = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("P"))
						rsaParameters.P = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("Q"))
						rsaParameters.Q = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("InverseQ"))
						rsaParameters.InverseQ = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("DP"))
						rsaParameters.DP = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("DQ"))
						rsaParameters.DQ = BufferUtil.FromBase64(child.GetValue());
				}
				keys.Add(new RsaParametersKey(rsaParameters, comment));
			}
			else if (node.MatchesName("DSAKeyValue"))
			{
				
				// Built the same way as the RSA case, from the P, Q, G, Y and X children.
				System.Security.Cryptography.DSAParameters dsaParameters = new System.Security.Cryptography.DSAParameters();
				
				for (int index = 0; index < node.GetChildCount(); index++)
				{
					
					XPathNode child = node.GetChildAt(index);
					if (child.MatchesName("P"))
						dsaParameters.P = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("Q"))
						dsaParameters.Q = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("G"))
						dsaParameters.G = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("Y"))
						dsaParameters.Y = BufferUtil.FromBase64(child.GetValue());
					else if (child.MatchesName("X"))
						dsaParameters.X = BufferUtil.FromBase64(child.GetValue());
				}
				
				keys.Add(new DsaParametersKey(dsaParameters, comment));
			}
			else
			{
				
				for (int index = 0; index < node.GetChildCount(); index++)
				{
					
					ParseXmlKeys(node.GetChildAt(index), comment, certificates, keys);
				}
			}
			
		}
		
		
		/// <summary>
		/// Regex groups 3, 6 and 8 hold the encryption name, the public blob and the private blob.
		/// The private blob is decrypted with the password before the algorithm name is read from
		/// the public blob.
		/// </summary>
		private static CryptoKeyBase ParsePuttyKey(MatchReplacer match, string password, string comment)
		{
			
			string encryption = match.GetGroup(3);
			string publicText = match.GetGroup(6);
			string privateText = match.GetGroup(8);
			
			TlsReader privateReader = new TlsReader(KeyFormatUtil.DecryptPuttyPrivate(KeyFormatUtil.EnsureSignPrefix(BufferUtil.ToBytes(privateText)), password, encryption));
			TlsReader publicReader = new TlsReader(KeyFormatUtil.EnsureSignPrefix(BufferUtil.ToBytes(publicText)));
			
			string algorithm = "";
			try
			{
				// The first string in the public blob names the algorithm; a read failure is
				// rethrown as code 271 with a message asking to check the encoding.
				algorithm = publicReader.ReadString();
			}
			catch (CodedException ex)
			{
				
				string message = "Cannot open certificate store: unknown key structure. Please verify that the PEM data is correctly encoded.";
				throw new CodedException(ex, 271, message);
			}
			
			if (BufferUtil.EqualsIgnoreCase(algorithm, "ssh-rsa"))
			{
				return new RsaSplitKeyBlob(publicReader, privateReader, comment);
			}
			else if (BufferUtil.EqualsIgnoreCase(algorithm, "ssh-dss"))
			{
				
				return new DsaSplitKeyBlob(publicReader, privateReader, comment);
			}
			else
			{
				
				throw new CodedException(271, "Cannot open certificate store: unrecognized SSH public key algorithm.");
			}
			
		}
		
		
		/// <summary>
		/// Turns the PEM body text into bytes and passes everything else through to DecodeKey
		/// unchanged.
		/// </summary>
		private static CryptoKeyBase DecodePemKey(string body, string password, string headers, string keyKind, string typeLabel, string comment)
		{
			
			return DecodeKey(BufferUtil.ToBytes(body), password, headers, keyKind, typeLabel, comment);
		}
		
		
		/// <summary>
		/// Chooses the key class from the type label and key kind, decrypting first when needed.
		/// Any combination it does not recognize leaves key null and ends in the code 271 error at
		/// the bottom.
		/// </summary>
		private static CryptoKeyBase DecodeKey(byte[] data, string password, string headers, string keyKind, string typeLabel, string comment)
		{
			
			byte[] iv = null;
			
			string cipher = null;
			
			bool isPrivate = (object) keyKind != null && BufferUtil.EqualsIgnoreCase(keyKind, "PRIVATE");
			
			CryptoKeyBase key = null;
			
			// Only a DEK-Info header is used, and a later DEK-Info replaces an earlier one.
			// Example: "DES-EDE3-CBC,0011223344556677" gives cipher "DES-EDE3-CBC" and an IV of
			// the first 8 bytes decoded from the hex.
			if ((object) headers != null && headers.Length > 0)
			{
				
				MatchReplacer headerMatch = KeyFormatUtil.HeaderLineRegex.Match(headers);
				
				if (headerMatch.HasMatch())
				{
					
					do 
					{
						
						string headerName = headerMatch.GetGroup(1);
						string headerValue = headerMatch.GetGroup(2);
						
						if ((object) headerValue != null && headerValue.Length > 0)
						{
							
							headerValue = headerValue.Trim();
							
							if (BufferUtil.EqualsIgnoreCase(headerName, "DEK-Info"))
							{
								
								string[] parts = BufferUtil.Split(headerValue, ",", true);
								
								cipher = parts[0];
								
								iv = BufferUtil.Take(8, BufferUtil.FromHex(parts[1]));
							}
						}
					}
					while (headerMatch.MoveNext());
				}
			}
			
			// Every branch below reads the bytes after they pass through EnsureSignPrefix.
			data = KeyFormatUtil.EnsureSignPrefix(data);
			
			if (BufferUtil.EqualsIgnoreCase(typeLabel, "SSH2 ENCRYPTED PRIVATE"))
			{
				
				TlsReader reader = new TlsReader(data);
				// The first 32-bit value must equal this fixed constant; any other value is
				// rejected as a bad header before anything is decrypted.
				if (reader.ReadInt32() != 1064303083)
				{
					
					string message = "Cannot open certificate store: invalid header in \"" + typeLabel + "\" data.";
					throw new CodedException(271, message);
				}
				
				// Read only to move the reader past the length field; the value is not used.
				int length = reader.ReadInt32();
				string keyTypeName = reader.ReadString();
				cipher = reader.ReadString();
				data = reader.ReadBytes();
				
				// Decrypted with the cipher named inside the blob; no IV is passed for this
				// format.
				data = KeyFormatUtil.DecryptPemBlock(data, password, cipher, null, true);
				
				// Lower-cased so the prefix test ignores case. A key type that matches neither
				// prefix leaves key null, which throws below.
				keyTypeName = keyTypeName.ToLower();
				if (keyTypeName.StartsWith("if-modn{sign{rsa"))
				{
					
					key = new RsaPrivateKeyBlob(data, comment);
				}
				else if (keyTypeName.StartsWith("dl-modp{sign{dsa"))
				{
					
					key = new DsaPrivateKeyBlob(data, comment);
				}
			}
			else if (BufferUtil.EqualsIgnoreCase(typeLabel, "SSH2 PUBLIC"))
			{
				
				TlsReader reader = new TlsReader(data);
				
				string algorithm = "";
				try
				{
					algorithm = reader.ReadString();
				}
				catch (CodedException ex)
				{
					
					string message = "Cannot open certificate store: unknown key structure. Please verify that the PEM data is correctly encoded.";
					throw new CodedException(ex, 271, message);
				}
				
				if (BufferUtil.EqualsIgnoreCase(algorithm, "ssh-rsa"))
				{
					
					key = new RsaPublicKeyBlob(reader, comment);
				}
				else if (BufferUtil.EqualsIgnoreCase(algorithm, "ssh-dss"))
				{
					
					key = new DsaPublicKeyBlob(reader, comment);
				}
				else
				{
					
					string message = "Cannot open certificate store: unrecognized SSH public key algorithm.";
					throw new CodedException(271, message);
				}
				
			}
			else if (isPrivate)
			{
				
				// With no DEK-Info header, the labels PRIVATE and ENCRYPTED PRIVATE take the PKCS8
				// path. A PRIVATE label that does have a DEK-Info header falls to the else branch,
				// matches neither RSA nor DSA there, and ends in the error below.
				if ((object) cipher == null && iv == null && (BufferUtil.EqualsIgnoreCase(typeLabel, "ENCRYPTED PRIVATE") || BufferUtil.EqualsIgnoreCase(typeLabel, "PRIVATE")))
				{
					key = DecodePkcs8PrivateKey(data, false, BufferUtil.EqualsIgnoreCase(typeLabel, "ENCRYPTED PRIVATE"), password, comment);
				}
				else
				{
					// Decrypted with the header's cipher and IV, which may be null for an RSA or
					// DSA PRIVATE block that had no DEK-Info header.
					data = KeyFormatUtil.DecryptPemBlock(data, password, cipher, iv, false);
					if (BufferUtil.EqualsIgnoreCase(typeLabel, "RSA PRIVATE"))
					{
						key = new PasswordProtectedRsaKey(data, comment);
					}
					else if (BufferUtil.EqualsIgnoreCase(typeLabel, "DSA PRIVATE"))
					{
						key = new DsaPkcs8Key(data, comment);
					}
				}
			}
			else
			{
				
				// Public keys are chosen by label alone: RSA PUBLIC, DSA PUBLIC, or a bare PUBLIC
				// label read as a public key info structure.
				if (BufferUtil.EqualsIgnoreCase(typeLabel, "RSA PUBLIC"))
				{
					
					key = new Pkcs1RsaKey(data, comment);
				}
				else if (BufferUtil.EqualsIgnoreCase(typeLabel, "DSA PUBLIC"))
				{
					
					key = new DsaPkcs1Key(data, comment);
				}
				else if (BufferUtil.EqualsIgnoreCase(typeLabel, "PUBLIC"))
				{
					
					key = DecodePublicKeyInfo(data, comment);
				}
			}
			
			if (key == null)
			{
				
				// The same message is used when a public key label is not recognized.
				string message = "Cannot open certificate store: the private key format is unknown.";
				throw new CodedException(271, message);
			}
			
			return key;
		}
		
		
		/// <summary>
		/// Reads a PKCS8 private key, decrypting it first when encrypted is set. Every failure
		/// other than a CodedException is turned into code 271 with the original message appended.
		/// </summary>
		private static CryptoKeyBase DecodePkcs8PrivateKey(byte[] data, bool ensurePrefix, bool encrypted, string password, string comment)
		{
			
			CryptoKeyBase key = null;
			
			Asn1Reader reader = null;
			
			try
			{
				
				string schemeOid;
				string kdfOid;
				
				if (ensurePrefix)
					data = KeyFormatUtil.EnsureSignPrefix(data);
				
				if (encrypted)
				{
					
					reader = new Asn1Reader(data);
					// Element 1 of the outer sequence is the encrypted payload. The paths below
					// walk fixed child indexes to reach the scheme OID, the KDF OID with its salt
					// and iteration count, and the cipher OID with its IV.
					data = reader.ReadNestedReader(0).ReadBytes(1);
					
					schemeOid = reader.ReadNestedReader(0).ReadNestedReader(0).ReadObjectIdText();
					kdfOid = reader.ReadNestedReader(0).ReadNestedReader(0).ReadNestedReader(1).ReadNestedReader(0).ReadObjectIdText();
					Asn1Reader kdfParameters = reader.ReadNestedReader(0).ReadNestedReader(0).ReadNestedReader(1).ReadNestedReader(0).ReadNestedReader(1);
					byte[] salt = kdfParameters.ReadValueBytes();
					int iterations = kdfParameters.ReadInteger();
					Asn1Reader encryptionScheme = reader.ReadNestedReader(0).ReadNestedReader(0).ReadNestedReader(1).ReadNestedReader(1);
					string cipher = encryptionScheme.ReadObjectIdText();
					byte[] iv = encryptionScheme.ReadValueBytes();
					
					// Accepts exactly one KDF and scheme OID pair and one cipher OID. Any other
					// combination is refused before the decryption step is attempted.
					if (!(kdfOid.Equals("1.2.840.113549.1.5.12") && schemeOid.Equals("1.2.840.113549.1.5.13")))
					{
						
						throw new CodedException(271, "Failed to decode PKCS8 private key: we only support pkcs5PBKDF2 & pkcs5PBES2.");
					}
					
					if (!cipher.Equals("1.2.840.113549.3.7"))
					{
						
						throw new CodedException(271, "Failed to decode PKCS8 private key: we only support DES-EDE3-CBC encryption schema.");
					}
					
					cipher = "DES-EDE3-CBC";
					// The key is derived with HMAC-SHA1 using the salt and iteration count read
					// from the structure.
					data = KeyFormatUtil.DecryptPemBlockWithParams(data, password, cipher, salt, false, "hmacsha1", iterations, iv);
				}
				
				reader = new Asn1Reader(data);
				reader.TrimToElement();
				
				// The algorithm OID sits inside element 1 of the private key structure. The two
				// OIDs accepted here are the ones GetKeyAlgorithm maps to RSA_RSA and X957_DSA.
				string algorithmOid = reader.ReadNestedReader(1).ReadObjectIdText();
				
				if (algorithmOid.Equals("1.2.840.113549.1.1.1"))
				{
					key = new PasswordProtectedRsaKey(data, comment);
				}
				else if (algorithmOid.Equals("1.2.840.10040.4.1"))
				{
					key = new DsaPkcs8Key(data, comment);
				}
				else
				{
					
					string message = "Cannot open certificate store: unknown algorithm OID: " + algorithmOid;
					throw new CodedException(271, message);
				}
				
			}
			catch (CodedException ex)
			{
				throw ex;
			}
			catch (System.Exception ex)
			{
				
				throw new CodedException(271, "Failed to decode PKCS8 private key: " + CodedException.GetMessage(ex));
			}
			
			return key;
		}
		
		
		/// <summary>
		/// Same pattern for a public key info structure, where the algorithm OID sits inside
		/// element 0. Non-coded exceptions are wrapped in code 271 with the text "Failed to decode
		/// public key".
		/// </summary>
		private static CryptoKeyBase DecodePublicKeyInfo(byte[] data, string comment)
		{
			
			CryptoKeyBase key = null;
			
			Asn1Reader reader = null;
			
			try
			{
				
				reader = new Asn1Reader(data);
				
				reader.TrimToElement();
				
				string algorithmOid = reader.ReadNestedReader(0).ReadObjectIdText();
				if (algorithmOid.Equals("1.2.840.113549.1.1.1"))
				{
					key = new Pkcs1RsaKey(data, comment);
				}
				else if (algorithmOid.Equals("1.2.840.10040.4.1"))
				{
					key = new DsaPkcs1Key(data, comment);
				}
				else
				{
					
					string message = "Cannot open certificate store: unknown algorithm OID: " + algorithmOid;
					throw new CodedException(271, message);
				}
				
			}
			catch (CodedException ex)
			{
				throw ex;
			}
			catch (System.Exception ex)
			{
				
				throw new CodedException(271, "Failed to decode public key: " + CodedException.GetMessage(ex));
			}
			
			return key;
		}
		
		
		/// <summary>
		/// Looks up a certificate by issuer and serial. Unless both are non-empty, Search falls
		/// back to matching the empty subject, which picks the first entry.
		/// </summary>
		public virtual CertificateInfo OpenText(string issuer, string serialNumber)
		{
			
			return Search(issuer, serialNumber, "", null);
		}
		
		
		public virtual CertificateInfo OpenText(string subject, byte[] encoded)
		{
			return OpenBytes(subject, encoded);
		}
		
		
		/// <summary>
		/// Looks up by subject and DER bytes, leaving issuer and serial empty so Search takes the
		/// subject path.
		/// </summary>
		public virtual CertificateInfo OpenBytes(string subject, byte[] encoded)
		{
			
			return Search("", "", subject, encoded);
		}
		
		
		/// <summary>
		/// Finds a certificate and fills a CertificateInfo from either KeyBlob or the entry it
		/// found. It also updates Subject and ExportedData. If no entry is found and no key is
		/// loaded, it throws code 272.
		/// </summary>
		protected internal virtual CertificateInfo Search(string issuer, string serialNumber, string subject, byte[] encoded)
		{
			
			CertificateEntry found = null;
			
			int index = 0;
			
			while (index < Entries.Size())
			{
				
				CertificateEntry entry = (CertificateEntry) Entries.ItemAt(index);
				
				// Issuer and serial path: the issuer must match exactly, while the serial
				// comparison ignores case. The loop does not stop, so the last matching entry
				// wins.
				if (issuer.Length > 0 && serialNumber.Length > 0)
				{
					
					string entryIssuer = GetIssuer(entry.Certificate);
					string entrySerial = this.GetFingerprint(entry.Certificate);
					if (entryIssuer.Equals(issuer) && entrySerial.ToUpper().Equals(serialNumber.ToUpper()))
					{
						found = entry;
					}
				}
				else
				{
					
					string entrySubject = GetSubject(entry.Certificate);
					
					// A subject of "*" takes the first entry and stops the loop.
					if (subject.Equals("*"))
					{
						found = entry;
						break;
					}
					
					// An exact match that ignores case also stops the loop, so later DER matches
					// are never checked.
					if (BufferUtil.EqualsIgnoreCase(entrySubject, subject))
					{
						found = entry;
						break;
					}
					
					// A substring match is kept only if nothing was found yet. An empty subject is
					// a substring of every name, so the first entry becomes the candidate.
					if (found == null && entrySubject.ToLower().IndexOf(subject.ToLower()) > -1)
					{
						
						found = entry;
					}
					
					// A match on the DER bytes replaces any substring candidate, and the loop
					// keeps going.
					if (BufferUtil.ArrayEquals(encoded, this.GetDerBytes(entry.Certificate)))
					{
						found = entry;
					}
					
				}
				
				index++;
			}
			
			CertificateInfo info = new CertificateInfo();
			
			// When a public key was loaded, the result describes that key and the certificate
			// found above is ignored.
			if (this.KeyBlob != null && this.KeyBlob.Length > 0)
			{
				
				info.SetEncoded(this.KeyBlob);
				
				if (this.Key.GetKeyType() == 1)
				{
					
					info.SetPublicKeyAlgorithm("RSA_RSA");
				}
				else if (this.Key.GetKeyType() == 2)
				{
					
					info.SetPublicKeyAlgorithm("X957_DSA");
				}
				
				byte[] keyData = ChannelState.EmptyBytes;
				// KeyBlob holds PEM text when it came from a PEM block and raw bytes when it came
				// from an SSH key line. The regex tells the two apart, and the fingerprints are
				// computed over the bytes this produces.
				MatchReplacer match = KeyFormatUtil.PemBlockRegex.Match(BufferUtil.ToAsciiString(this.KeyBlob));
				if (!match.HasMatch())
				{
					keyData = KeyFormatUtil.EnsureSignPrefix(this.KeyBlob);
				}
				else
				{
					keyData = KeyFormatUtil.DecodeSshKeyBlob(this.KeyBlob);
				}
				info.SetThumbprintMD5(KeyFormatUtil.ComputeHashHex("MD5", keyData));
				info.SetThumbprintSHA1(KeyFormatUtil.ComputeHashHex("SHA1", keyData));
				info.SetThumbprintSHA256(KeyFormatUtil.ComputeHashHex("SHA256", keyData));
				
				if (this.Key != null)
				{
					info.SetKeyLength(this.Key.GetKeySize());
				}
				
			}
			else
			{
				
				// Fills every field from the found certificate. The three fingerprints are hashes
				// of its DER bytes.
				if (found != null)
				{
					
					Subject = GetSubject(found.Certificate);
					byte[] der = this.GetDerBytes(found.Certificate);
					info.SetEncoded(der);
					info.SetEffectiveDate(this.GetValidFrom(found.Certificate));
					info.SetExpirationDate(this.GetValidTo(found.Certificate));
					info.SetExtensions(GetExtensions(found.Certificate));
					info.SetIssuer(GetIssuer(found.Certificate));
					info.SetName(found.Name);
					info.SetPublicKeyAlgorithm(GetKeyAlgorithm(found.Certificate));
					info.SetKeyLength(GetKeySize(found.Certificate));
					info.SetSerialNumber(this.GetFingerprint(found.Certificate));
					info.SetSignatureAlgorithm(this.GetSignatureAlgorithm(found.Certificate));
					info.SetSubject(Subject);
					info.SetThumbprintMD5(KeyFormatUtil.ComputeHashHex("MD5", der));
					info.SetThumbprintSHA1(KeyFormatUtil.ComputeHashHex("SHA1", der));
					info.SetThumbprintSHA256(KeyFormatUtil.ComputeHashHex("SHA256", der));
					info.SetVersion(GetVersion(found.Certificate));
					info.SetUsage(found.Usage);
					info.SetHasPrivateKey(found.HasPrivateKey);
					
				}
				else if (this.Key == null)
				{
					
					throw new CodedException(272, "Cannot find specified certificate.");
				}
				
			}
			
			ExportedData = info.GetEncoded();
			return info;
		}
		
		
		/// <summary>
		/// Always throws code 702.
		/// </summary>
		public virtual void SetHost(string host)
		{
			
			throw new CodedException(702, "Not implemented.");
		}
		
		
		protected internal byte[] GetDerBytes(ExtendedCertificateOrCertificate certificate)
		{
			
			return BufferUtil.Copy(certificate.GetBytes());
		}
		
		
		/// <summary>
		/// Parses the ASN.1 time using its tag and text, then formats it as "dd-MMM-yyyy HH:mm:ss"
		/// with the offset.
		/// </summary>
		protected internal string GetValidFrom(ExtendedCertificateOrCertificate certificate)
		{
			
			System.DateTime date = KeyFormatUtil.ParseAsn1Time(certificate.SignedDataOption.TbsCertificate.Validity.NotBefore.tag, certificate.SignedDataOption.TbsCertificate.Validity.NotBefore.Text);
			return DateValue.FormatDateWithOffset(date, "dd-MMM-yyyy HH:mm:ss");
		}
		
		
		protected internal string GetValidTo(ExtendedCertificateOrCertificate certificate)
		{
			
			System.DateTime date = KeyFormatUtil.ParseAsn1Time(certificate.SignedDataOption.TbsCertificate.Validity.NotAfter.tag, certificate.SignedDataOption.TbsCertificate.Validity.NotAfter.Text);
			return DateValue.FormatDateWithOffset(date, "dd-MMM-yyyy HH:mm:ss");
		}
		
		
		/// <summary>
		/// Returns an empty list when the certificate has no extensions field.
		/// </summary>
		protected internal ObjectList GetExtensions(ExtendedCertificateOrCertificate certificate)
		{
			
			ObjectList result = new ObjectList();
			
			if (certificate.SignedDataOption.TbsCertificate.ExtensionsField.flagged)
			{
				
				Extensions extensions = new Extensions();
				extensions.DecodeRequired(certificate.SignedDataOption.TbsCertificate.ExtensionsField.content);
				
				for (int index = 0; index < extensions.ChildCount(); index++)
				{
					Extension extension = (Extension) extensions.GetChild(index);
					// An extension counts as critical only when its Critical field is present and
					// its first content byte is non-zero.
					result.Add(new NamedBinaryValue(extension.ExtensionId.Value, extension.ExtensionBody.content, extension.Critical.IsFlagged() && extension.Critical.content[0] != 0));
				}
				
			}
			return result;
		}
		
		
		/// <summary>
		/// Builds the issuer name in the order its components are stored. Values with tag 30 are
		/// decoded as UTF-16BE and all others with GetString. A value containing a comma is put in
		/// quotes, so "a, b" becomes CN="a, b". An OID is replaced by its name whenever GetOidName
		/// has one.
		/// </summary>
		protected internal string GetIssuer(ExtendedCertificateOrCertificate certificate)
		{
			
			ObjectList components = certificate.SignedDataOption.TbsCertificate.Issuer.Name.children;
			string result = "";
			
			for (int index = 0; index < components.Size(); index++)
			{
				
				NameComponent component = (NameComponent) components.ItemAt(index);
				ObjectList attributes = component.children;
				for (int attributeIndex = 0; attributeIndex < attributes.Size(); attributeIndex++)
				{
					
					AttributeTypeValue attribute = (AttributeTypeValue) attributes.ItemAt(attributeIndex);
					string name = attribute.AttributeType.Value;
					string value = "";
					
					if (attribute.AttributeValue.tag == 30)
					{
						value = BufferUtil.Decode(attribute.AttributeValue.content, "UTF-16BE");
					}
					else
					{
						value = BufferUtil.GetString(attribute.AttributeValue.content);
					}
					
					if (value.IndexOf(",") >= 0)
					{
						value = "\"" + value + "\"";
					}
					
					if ((object) KeyFormatUtil.GetOidName(name) != null)
					{
						name = KeyFormatUtil.GetOidName(name);
					}
					
					result = result + (result.Length > 0?", ":"") + name + "=" + value;
				}
				
			}
			return result;
		}
		
		
		/// <summary>
		/// Wraps the whole public key info structure in PEM, with the label chosen from the
		/// algorithm OID. For any other OID the raw bytes are returned as a string.
		/// </summary>
		protected internal static string GetPublicKeyPem(ExtendedCertificateOrCertificate certificate)
		{
			
			byte[] keyBytes = certificate.SignedDataOption.TbsCertificate.SubjectPublicKeyInfo.GetBytes();
			string algorithmOid = certificate.SignedDataOption.TbsCertificate.SubjectPublicKeyInfo.Algorithm.Algorithm.Value;
			if (algorithmOid.Equals("1.2.840.113549.1.1.1"))
			{
				keyBytes = BufferUtil.ToPem(keyBytes, "RSA PUBLIC KEY");
			}
			else if (algorithmOid.Equals("1.2.840.10040.4.1"))
			{
				keyBytes = BufferUtil.ToPem(keyBytes, "DSA PUBLIC KEY");
			}
			return BufferUtil.GetString(keyBytes);
		}
		
		
		/// <summary>
		/// Maps the two algorithm OIDs the store understands to RSA_RSA and X957_DSA; any other OID
		/// gives an empty string.
		/// </summary>
		protected internal string GetKeyAlgorithm(ExtendedCertificateOrCertificate certificate)
		{
			
			string algorithmOid = certificate.SignedDataOption.TbsCertificate.SubjectPublicKeyInfo.Algorithm.Algorithm.Value;
			if (algorithmOid.Equals("1.2.840.113549.1.1.1"))
			{
				
				return "RSA_RSA";
			}
			else if (algorithmOid.Equals("1.2.840.10040.4.1"))
			{
				
				return "X957_DSA";
			}
			else
			{
				
				return "";
			}
		}
		
		
		/// <summary>
		/// For an integer pair the first integer is measured; CreatePublicKey treats it as the RSA
		/// modulus. A single integer is the DSA public value. Any other key shape gives 0.
		/// </summary>
		protected internal int GetKeySize(ExtendedCertificateOrCertificate certificate)
		{
			
			Asn1Object publicKey = certificate.SignedDataOption.TbsCertificate.SubjectPublicKeyInfo.PublicKey;
			if (publicKey is IntegerPair)
			{
				
				return RoundBitLength(((IntegerPair) publicKey).First.content);
			}
			else if (publicKey is Asn1RawInteger)
			{
				
				return RoundBitLength(((Asn1RawInteger) publicKey).content);
			}
			else
				return 0;
		}
		
		
		private int RoundBitLength(byte[] value)
		{
			
			int bits = new Asn1Integer(value).BitLength();
			// Rounds the bit length up to a whole number of bytes: 2047 gives (2047+7)/8*8 = 2048,
			// 2048 stays 2048, and 1 gives 8.
			return (bits + 7) / 8 * 8;
		}
		
		
		/// <summary>
		/// Despite the method name, the result is the serial number in upper-case hex. The serial
		/// bytes are read with a positive sign, and the hex is left-padded with zeros to two digits
		/// per byte. Example: bytes 00 0A give "A", which is padded to "000A".
		/// </summary>
		protected internal string GetFingerprint(ExtendedCertificateOrCertificate certificate)
		{
			
			byte[] serial = certificate.SignedDataOption.TbsCertificate.SerialNumber.content;
			string result = new Asn1Integer(1, serial).ToRadixString(16).ToUpper();
			for (int length = result.Length; length < serial.Length * 2; length++)
			{
				result = "0" + result;
			}
			return result;
		}
		
		
		/// <summary>
		/// Four signature OIDs map to fixed names; any other OID goes to GetOidFriendlyName.
		/// </summary>
		protected internal string GetSignatureAlgorithm(ExtendedCertificateOrCertificate certificate)
		{
			
			string algorithmOid = certificate.SignedDataOption.SignatureAlgorithm.Algorithm.Value;
			if (algorithmOid.Equals("1.3.14.3.2.29"))
			{
				return "sha1RSA";
			}
			else if (algorithmOid.Equals("1.2.840.113549.1.1.5"))
			{
				return "RSA_SHA1RSA";
			}
			else if (algorithmOid.Equals("1.2.840.10040.4.3"))
			{
				return "DATA_STRUCTURE";
			}
			else if (algorithmOid.Equals("1.2.840.113549.1.1.4"))
			{
				return "RSA_MD5";
			}
			else
			{
				return KeyFormatUtil.GetOidFriendlyName(algorithmOid);
			}
		}
		
		
		/// <summary>
		/// Built the same way as GetIssuer but from the subject. It is static so that Load's static
		/// helpers can name certificate entries with it.
		/// </summary>
		protected internal static string GetSubject(ExtendedCertificateOrCertificate certificate)
		{
			
			ObjectList components = certificate.SignedDataOption.TbsCertificate.Subject.Name.children;
			string result = "";
			for (int index = 0; index < components.Size(); index++)
			{
				
				NameComponent component = (NameComponent) components.ItemAt(index);
				ObjectList attributes = component.children;
				for (int attributeIndex = 0; attributeIndex < attributes.Size(); attributeIndex++)
				{
					
					AttributeTypeValue attribute = (AttributeTypeValue) attributes.ItemAt(attributeIndex);
					string name = attribute.AttributeType.Value;
					string value = "";
					
					if (attribute.AttributeValue.tag == 30)
					{
						value = BufferUtil.Decode(attribute.AttributeValue.content, "UTF-16BE");
					}
					else
					{
						value = BufferUtil.GetString(attribute.AttributeValue.content);
					}
					
					if (value.IndexOf(",") >= 0)
					{
						value = "\"" + value + "\"";
					}
					
					if ((object) KeyFormatUtil.GetOidName(name) != null)
					{
						name = KeyFormatUtil.GetOidName(name);
					}
					
					result = result + (result.Length > 0?", ":"") + name + "=" + value;
				}
				
			}
			return result;
		}
		
		
		/// <summary>
		/// Version values 0, 1 and 2 become V1 to V3; any other value gives an empty string.
		/// </summary>
		protected internal string GetVersion(ExtendedCertificateOrCertificate certificate)
		{
			
			switch (((Asn1Int) certificate.SignedDataOption.TbsCertificate.Version.Inner).IntValue)
			{
				
				case 0: 
					return "V1";
					
				case 1: 
					return "V2";
					
				case 2: 
					return "V3";
					
				default: 
					return "";
					
			}
		}
		
		
		/// <summary>
		/// Ignores name and password and returns the private part of the loaded key, or null when
		/// no key is loaded.
		/// </summary>
		public virtual IPrivateKeyData GetNamedItem(string name, string password)
		{
			if (this.Key != null)
			{
				return this.Key.GetPrivateKey();
			}
			else
				return null;
		}
		
		
		/// <summary>
		/// A loaded key always takes precedence, whatever subject or bytes are given. Otherwise the
		/// entries are matched as in Search, with two differences: subject comparison is
		/// case-sensitive, and the loop never stops early. So "*" ends on the last entry, and a
		/// later exact or DER match replaces an earlier one.
		/// </summary>
		public virtual DsaKeyParameters GetReader(string subject, byte[] encoded)
		{
			
			CertificateEntry found;
			
			if (this.Key != null)
			{
				
				return this.Key.GetPublicKey();
			}
			else
			{
				
				found = null;
				int index = 0;
				
				while (index < Entries.Size())
				{
					
					CertificateEntry entry = (CertificateEntry) Entries.ItemAt(index);
					
					if (subject.Equals("*"))
					{
						found = entry;
					}
					else if (GetSubject(entry.Certificate).Equals(subject))
					{
						found = entry;
					}
					else if (found == null && GetSubject(entry.Certificate).IndexOf(subject) > - 1)
					{
						found = entry;
					}
					
					if (BufferUtil.ArrayEquals(encoded, this.GetDerBytes(entry.Certificate)))
					{
						found = entry;
					}
					
					index++;
				}
				
				return found != null ? CreatePublicKey(found.Certificate) : null;
			}
			
		}
		
		
		/// <summary>
		/// Rebuilds a public key from the certificate. An integer pair is read as an RSA modulus
		/// and exponent. A single integer is read as a DSA public value, with the prime, subprime
		/// and base decoded from the algorithm parameters. Any failure while building either key
		/// becomes code 280.
		/// </summary>
		protected internal DsaKeyParameters CreatePublicKey(ExtendedCertificateOrCertificate certificate)
		{
			
			DsaKeyParameters result;
			Asn1Object publicKey;
			KeyEncoder encoder;
			
			if (certificate == null)
			{
				
				return null;
			}
			
			result = null;
			
			publicKey = certificate.SignedDataOption.TbsCertificate.SubjectPublicKeyInfo.PublicKey;
			
			if (publicKey is IntegerPair)
			{
				
				try
				{
					
					encoder = KeyEncoder.Create("RSA");
					
					Asn1Integer modulus = new Asn1Integer(1, ((IntegerPair) publicKey).First.content);
					
					Asn1Integer exponent = new Asn1Integer(1, ((IntegerPair) publicKey).Second.content);
					
					result = encoder.EncodePublicKey(new RsaPublicKeySpec(modulus, exponent));
				}
				catch (System.Exception)
				{
					
					string message = "Could not validate key data.";
					throw new CodedException(280, message);
				}
				
			}
			else if (publicKey is Asn1RawInteger)
			{
				
				try
				{
					
					KeyDerivationParams parameters = new KeyDerivationParams();
					parameters.DecodeRequired(certificate.SignedDataOption.TbsCertificate.SubjectPublicKeyInfo.Algorithm.Parameters.GetBytes());
					
					Asn1Integer publicValue = new Asn1Integer(1, ((Asn1RawInteger) publicKey).content);
					
					Asn1Integer prime = new Asn1Integer(1, parameters.Prime.content);
					
					Asn1Integer subPrime = new Asn1Integer(1, parameters.SubPrime.content);
					
					Asn1Integer generator = new Asn1Integer(1, parameters.Base.content);
					
					DsaKeySpec spec = new DsaPublicKeySpec(publicValue, prime, subPrime, generator);
					
					encoder = KeyEncoder.Create("DSA");
					result = encoder.EncodePublicKey(spec);
				}
				catch (System.Exception)
				{
					
					string message = "Could not validate key data.";
					throw new CodedException(280, message);
				}
				
			}
			else
			{
				
				throw new CodedException(280, "Unrecognized public key format.");
			}
			
			return result;
		}
		
		
		/// <summary>
		/// Uses the same matching as GetReader but prefers a found certificate over the loaded key.
		/// The public key bytes are PEM-wrapped with an RSA or DSA PUBLIC KEY label. If the
		/// algorithm is unknown, the bytes stay unwrapped. If nothing is found and no key is
		/// loaded, keyBytes stays empty.
		/// </summary>
		public virtual string GetBytesText(string subject, byte[] encoded)
		{
			
			CertificateEntry found = null;
			
			int index = 0;
			
			while (index < Entries.Size())
			{
				
				CertificateEntry entry = (CertificateEntry) Entries.ItemAt(index);
				
				if (subject.Equals("*"))
				{
					found = entry;
				}
				else if (GetSubject(entry.Certificate).Equals(subject))
				{
					found = entry;
				}
				else if (found == null && GetSubject(entry.Certificate).IndexOf(subject) > - 1)
				{
					found = entry;
				}
				
				if (BufferUtil.ArrayEquals(encoded, this.GetDerBytes(entry.Certificate)))
				{
					found = entry;
				}
				
				index++;
			}
			
			byte[] keyBytes = ChannelState.EmptyBytes;
			DsaKeyParameters publicKey = null;
			string algorithm = "";
			if (found != null && found.Certificate != null)
			{
				
				publicKey = CreatePublicKey(found.Certificate);
				algorithm = GetKeyAlgorithm(found.Certificate);
			}
			else if (this.Key != null)
			{
				
				publicKey = this.Key.GetPublicKey();
				if (this.Key.GetKeyType() == 1)
				{
					algorithm = "RSA_RSA";
				}
				else if (this.Key.GetKeyType() == 2)
				{
					algorithm = "X957_DSA";
				}
			}
			
			if (publicKey != null)
			{
				
				keyBytes = publicKey.GetBytes();
			}
			
			if (algorithm.Equals("RSA_RSA"))
			{
				keyBytes = BufferUtil.ToPem(keyBytes, "RSA PUBLIC KEY");
			}
			else if (algorithm.Equals("X957_DSA"))
			{
				keyBytes = BufferUtil.ToPem(keyBytes, "DSA PUBLIC KEY");
			}
			
			return BufferUtil.GetString(keyBytes);
		}
		
		
		/// <summary>
		/// Ignores name and password. It returns the private key PEM-wrapped with an RSA or DSA
		/// label according to GetStatus; any other key type is returned unwrapped. Any exception,
		/// or having no key, gives null.
		/// </summary>
		public virtual string FindValue(string name, string password)
		{
			
			try
			{
				if (this.Key != null)
				{
					
					IPrivateKeyData privateKey = this.Key.GetPrivateKey();
					
					byte[] keyBytes = ChannelState.EmptyBytes;
					if (privateKey != null)
					{
						
						keyBytes = privateKey.GetBytes();
					}
					
					switch (this.GetStatus())
					{
						case 1:  keyBytes = BufferUtil.ToPem(keyBytes, "RSA PRIVATE KEY");
							break;
						case 2:  keyBytes = BufferUtil.ToPem(keyBytes, "DSA PRIVATE KEY");
							break;
					}
					
					return BufferUtil.GetString(keyBytes);
				}
				else
				{
					
					return null;
				}
			}
			catch (System.Exception)
			{
				return null;
			}
			
		}
		
		
		/// <summary>
		/// True only when a key is loaded and it has a private part; any exception gives false.
		/// </summary>
		public virtual bool HasValue(string name)
		{
			
			try
			{
				if (this.Key != null)
				{
					
					return this.Key.GetPrivateKey() != null;
				}
				else
				{
					
					return false;
				}
			}
			catch (System.Exception)
			{
				return false;
			}
			
		}
		
		
		public virtual string GetValue(string name)
		{
			
			return "";
		}
		
		
		/// <summary>
		/// Returns the loaded key's type when there is one. Otherwise it returns -1 for a store
		/// that holds only certificates and 0 for an empty store.
		/// </summary>
		public virtual int GetStatus()
		{
			
			if (this.Key != null)
			{
				return this.Key.GetKeyType();
			}
			else
			{
				
				if (Entries.Size() > 0)
				{
					return - 1;
				}
				else
				{
					return 0;
				}
			}
			
		}
		
		
		/// <summary>
		/// Picks the last entry whose Name equals name, or the first entry if none does. It returns
		/// that certificate followed by its issuers found through BuildChain, each as PEM; an empty
		/// store gives an empty array.
		/// </summary>
		public virtual Certificate2[] ListItems(string name)
		{
			
			ObjectList chain = new ObjectList();
			
			ExtendedCertificateOrCertificate selected = null;
			int index = 0;
			while (index < Entries.Size())
			{
				
				CertificateEntry entry = (CertificateEntry) Entries.ItemAt(index);
				if (entry.Name.Equals(name))
				{
					selected = entry.Certificate;
				}
				index++;
			}
			
			if (selected == null && Entries.Size() > 0)
			{
				selected = ((CertificateEntry) Entries.ItemAt(0)).Certificate;
			}
			
			if (selected != null)
			{
				
				chain.Add(new Certificate2(BufferUtil.ToPem(this.GetDerBytes(selected), "CERTIFICATE")));
				
				this.BuildChain(selected, chain);
			}
			
			return (Certificate2[]) chain.ToArray(typeof(Certificate2));
		}
		
		
		/// <summary>
		/// Stops at a certificate whose subject string equals its issuer string. Otherwise it takes
		/// the first entry whose subject equals the issuer and whose key verifies this
		/// certificate's signature, adds it, and recurses. A verification that throws
		/// CryptographicException counts as a non-match, and the search continues.
		/// </summary>
		private void BuildChain(ExtendedCertificateOrCertificate certificate, ObjectList chain)
		{
			
			string subject = GetSubject(certificate);
			string issuer = GetIssuer(certificate);
			if (subject.Equals(issuer))
			{
				
				return ;
			}
			
			int index = 0;
			
			while (index < Entries.Size())
			{
				
				CertificateEntry entry = (CertificateEntry) Entries.ItemAt(index);
				
				string entrySubject = GetSubject(entry.Certificate);
				if (issuer.Equals(entrySubject))
				{
					
					Certificate2 issuerCertificate = new Certificate2(BufferUtil.ToPem(this.GetDerBytes(entry.Certificate), "CERTIFICATE"));
					try
					{
						if (KeyFormatUtil.VerifyCertificateSignature(certificate.SignedDataOption, issuerCertificate))
						{
							
							chain.Add(issuerCertificate);
							this.BuildChain(entry.Certificate, chain);
							return ;
						}
					}
					catch (System.Security.Cryptography.CryptographicException)
					{
					}
				}
				
				index++;
			}
			return ;
		}
		
		
		public virtual void SetHandler(CertificateStoreSettings settings)
		{
			
			// Passes every entry as PEM, together with its subject, issuer and serial hex.
			for (int index = 0; index < Entries.Size(); index++)
			{
				ExtendedCertificateOrCertificate certificate = ((CertificateEntry) Entries.ItemAt(index)).Certificate;
				settings.WriteCertificateRecord(BufferUtil.ToPem(this.GetDerBytes(certificate), "CERTIFICATE"), GetSubject(certificate), GetIssuer(certificate), this.GetFingerprint(certificate), false);
			}
		}
		
		
		/// <summary>
		/// This and each remaining member throw CodedException 702, so the store cannot be written
		/// to and has no native handle.
		/// </summary>
		public virtual void Send(string name, int storeType, int keyType, Certificate2 certificate, CertificateInfo info, ObjectList chain, string password, int options, string algorithm)
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual void SetCredentials(string name, string password)
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual void Store(string name, string data, string password, int options)
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual void StoreBytes(byte[] data, string name, string password, int options)
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual void SendAsync(string name, int storeType, int keyType, Certificate2 certificate, CertificateInfo info, ObjectList chain, string password, int options, string algorithm)
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual string Encode(byte[] data, long offset, int length, string format)
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual IntPtr GetHandle()
		{
			throw new CodedException(702, "Functionality not available");
		}
		
		
		public virtual void SetContext(IntPtr handle)
		{
			throw new CodedException(702, "Functionality not available");
		}
	}
}
