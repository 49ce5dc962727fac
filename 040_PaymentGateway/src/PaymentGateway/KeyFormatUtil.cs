/*
 * Collects static helpers for certificate and key material: converting distinguished names, ASN.1
 * times and subject alternative names between text and ASN.1 objects, turning certificate keys
 * into RSAParameters or DSAParameters and XML, decrypting PEM and PuTTY private key blocks, and
 * building certificates packed into a password-protected PKCS#12 store. CreatePkcs12Store drives
 * the largest path: it generates a key, wraps it with BuildRsaPrivateKeyInfo or
 * BuildDsaPrivateKeyInfo, encrypts it with EncryptWithPassword, has CreateCertificate build and
 * sign the certificate, then protects the whole safe with ComputeMac. Key reading goes from
 * ReadRsaKey or ReadDsaKey to BuildRsaParameters or BuildDsaParameters, whose boxed results feed
 * ExportKeyXml, CreateCertificate and VerifyCertificateSignature. Shared state is static:
 * OidNameTable, filled by the static constructor and read by the distinguished-name helpers, plus
 * regexes and lookup arrays that no method here reassigns.
 */
using PaymentGateway;
using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Globalization;
using System.Security.Cryptography;
using System.Text.RegularExpressions;

namespace PaymentGateway
{
	/// <summary>
	/// Utility class for the Certificate component.
	/// </summary>
	internal sealed class KeyFormatUtil
	{
		/// <summary>
		/// Bit masks for the key-usage flags, highest bit first; each entry lines up by index with
		/// KeyUsageNames, so both arrays must keep the same length and order.
		/// </summary>
		public static int[] KeyUsageValues = new int[] { 128, 64, 32, 16, 8, 4, 2, 1 };
		
		/// <summary>
		/// Display names matched by index to KeyUsageValues: index 0 names mask 128 and index 7
		/// names mask 1.
		/// </summary>
		public static string[] KeyUsageNames = new string[] { "Digital Signatures", "Key Authentication", "Key Encryption", "Data Encryption", "Key Agreement", "Certificate Signing", "Key Signing", "Encryption Only" };
		
        /// <summary>
        /// Matches one PEM armoured block. Group 2 captures the dash run and is back-referenced, so
        /// the BEGIN and END lines must use the same number of dashes; group 3 is the label,
        /// repeated by \3 so END must name the same label as BEGIN; group 8 holds optional 'Name:
        /// value' header lines; group 9 holds the base64 body lines that ExtractPemData reads.
        /// </summary>
        public static String PemBlockPattern = "((-{4,5})[ \\t]?BEGIN ((((?:(.+) )?(PRIVATE|PUBLIC)) KEY)|CERTIFICATE)[ \\t]?\\2)(?:[\\r\\n|\\r|\\n]*)((?:.*:(?:[ \\t](?:[^\\\\\\r\\n]*(?:\\\\(?:\\r\\n|\\r|\\n)?)?)*)?(?:\\r\\n|\\r|\\n))*)(?:[\\r\\n|\\r|\\n]*)((?:[a-zA-Z0-9+/]+={0,2}(?:[\\r\\n|\\r|\\n]+))+)(\\2[ \\t]?END \\3[ \\t]?\\2)(?:[\\r\\n|\\r|\\n]*)";
		/// <summary>
		/// Matches one 'Name: value' header line: group 1 is the name and group 2 the value, which
		/// can run over several lines when each line ends in a backslash.
		/// </summary>
		public static String HeaderLinePattern = "([^: \\t\\r\\n]+)[ \\t]*:((?:[^\\\\\\r\\n]*(?:[ \\t]*\\\\(?:\\r\\n|\\r|\\n))*)+)(?:\\r\\n|\\r|\\n)";
		/// <summary>
		/// Matches a one-line SSH public key: group 1 is the algorithm after 'ssh-', group 2 the
		/// base64 key blob, group 3 the optional trailing comment.
		/// </summary>
		public static String SshPublicKeyPattern = "ssh-(rsa|dsa|dss) ([a-zA-Z0-9+/]+={0,2})(?: (.*))?";
		/// <summary>
		/// Matches a PuTTY key file header in fixed field order: group 1 file version, 2 key
		/// algorithm, 3 encryption name (aes256-cbc or none, the two that DecryptPuttyPrivate
		/// accepts), 4 comment, 5 and 6 the public line count and base64 data, 7 and 8 the private
		/// line count and data, 9 the MAC text.
		/// </summary>
		public static String PuttyKeyPattern = "PuTTY-User-Key-File-(1|2):[ \\t]*ssh-(rsa|dss)[ \\t]*(?:[\\r\\n|\\r|\\n]*)Encryption:[ \\t]*(aes256-cbc|none)[ \\t]*(?:[\\r\\n|\\r|\\n]*)Comment:[ \\t]*(.*)[ \\t]*(?:[\\r\\n|\\r|\\n]*)Public-Lines:[ \\t]*(\\d+)[ \\t]*(?:[\\r\\n|\\r|\\n]*)([a-zA-Z0-9+/\\s]+={0,2})[ \\t]*(?:[\\r\\n|\\r|\\n]*)Private-Lines:[ \\t]*(\\d+)[ \\t]*(?:[\\r\\n|\\r|\\n]*)([a-zA-Z0-9+/\\s]+={0,2})[ \\t]*(?:[\\r\\n|\\r|\\n]*)Private-MAC:[ \\t]*([a-zA-Z0-9]+)[ \\t]*(?:[\\r\\n|\\r|\\n]*)";
        /// <summary>
        /// Static field initializers run in textual order, so each pattern string above is already
        /// assigned when the RegexUtil built from it is created.
        /// </summary>
        public static RegexUtil PemBlockRegex = new RegexUtil(PemBlockPattern, 6);
		public static RegexUtil HeaderLineRegex = new RegexUtil(HeaderLinePattern, 6);
		public static RegexUtil SshPublicKeyRegex = new RegexUtil(SshPublicKeyPattern, 6);
		public static RegexUtil PuttyKeyRegex = new RegexUtil(PuttyKeyPattern, 6);
		
		/// <summary>
		/// Maps attribute OIDs to short distinguished-name labels; GetOidName reads it forward and
		/// GetOidForName scans it in reverse to turn a label back into its OID.
		/// </summary>
		protected internal static Hashtable OidNameTable = new Hashtable();
		public static int OptionFlags = 0;
		
		/// <summary>
		/// Runs once before the class is first used and fills OidNameTable, so every lookup helper
		/// below sees the full table.
		/// </summary>
		static KeyFormatUtil()
		{
			// Each OID gets one short name and all thirteen names are distinct, so the reverse
			// scan in GetOidForName can match at most one OID per label.
			RuntimeHelper.SetValue(OidNameTable, "1.2.840.113549.1.9.1", "E");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.3", "CN");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.6", "C");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.7", "L");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.8", "S");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.9", "STREET");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.10", "O");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.11", "OU");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.12", "T");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.17", "PostalCode");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.4", "SN");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.42", "G");
			RuntimeHelper.SetValue(OidNameTable, "2.5.4.43", "I");
		}
		
		/// <summary>
		/// Turns ASN.1 time text into a DateTime. Tag 24 (GeneralizedTime, four-digit year) is
		/// tried against eight layouts, with or without minutes, seconds, fractions and a trailing
		/// Z; any other tag is treated as the two-digit-year form.
		/// </summary>
		public static DateTime ParseAsn1Time(int tagType, String text)
		{
			String[] formats;
			int year;
			if (tagType == 24)
			{
				formats = new String[]{"yyyyMMddHH", "yyyyMMddHHmm", "yyyyMMddHHmmss", "yyyyMMddHHmmss.fff", "yyyyMMddHHZ", "yyyyMMddHHmmZ", "yyyyMMddHHmmssZ", "yyyyMMddHHmmss.fffZ"};
				return DateValue.ParseDateWithFormats(text, formats, true);
			}

			// Pivot for two-digit years: leading digits 00 to 49 get "20" prepended, so 49 becomes
			// 2049, while 50 to 99 keep their two-digit text and are left to DateValue.ParseDate.
			year = BufferUtil.ParseInt(BufferUtil.Substring(text, 0, 2));
			if (year < 50)
				text = "20" + text;
			return DateValue.ParseDate(text);
		}
		
		
		public static String GetOidName(String oid)
		{
			return ((String) RuntimeHelper.GetValue(OidNameTable, oid));
		}
		
		/// <summary>
		/// Splits text such as 'CN=Test, O="A, B"' into one NameComponent per attribute, each
		/// holding a single AttributeTypeValue. A small state machine walks the characters: in
		/// label mode it collects the label until '=', then in value mode it collects until an
		/// unquoted comma or the end of the text. Quotes are removed but protect commas, so the
		/// example yields CN "Test" and O "A, B". Empty text returns an empty list.
		/// </summary>
		public static DistinguishedNameList ParseDistinguishedName(String text)
		{
			DistinguishedNameList names = new DistinguishedNameList();
            TextBuffer2 key = new TextBuffer2();
            TextBuffer2 value = new TextBuffer2();
			bool inKey = true;
			bool inQuotes = false;
			bool complete = false;
			int index = 0;
			while (index < text.Length)
			{
				char c = text[index];
				if (inKey)
				{
					// Only the first '=' switches to the value; later '=' signs fall into value
					// mode and are kept as ordinary characters.
					if (c == '=')
					{
						inKey = false;
					}
					else if (c != ' ')
					{
						// Spaces are dropped anywhere in the label, so ' C N' and 'CN' both become
						// 'CN'.
						key.AppendChar(c);
					}
				}
				else
				{
					if (inQuotes)
					{
						if (c == '"')
						{
							inQuotes = false;
						}
						else
						{
							value.AppendChar(c);
						}
					}
					else if (c == '"')
					{
						// The opening quote is not stored and the closing one just leaves quoted
						// mode, so several quoted runs in one value simply concatenate.
						inQuotes = true;
					}
					else if (c == ',')
					{
						// An unquoted comma ends this attribute and returns to label mode, where
						// the space after ', ' is then dropped.
						inKey = true;
						complete = true;
					}
					else
					{
						value.AppendChar(c);
					}
					// The end of the text also completes the attribute, but this check sits inside
					// the value branch, so text that ends while still in the label, such as 'CN='
					// or a trailing label without '=', emits nothing for that part.
					if (index == text.Length - 1)
					{
						complete = true;
					}
					if (complete)
					{
						AttributeTypeValue attribute = new AttributeTypeValue();
	                    // Labels without a table entry, including lowercase 'cn' or a dotted OID,
	                    // pass through GetOidForName unchanged and are used as the OID text.
	                    String oid = KeyFormatUtil.GetOidForName(key.ToText());
						attribute.AttributeType.Id = oid;
						// GetValueTag picks the string type, but the content is always the UTF-8
						// bytes of the collected text whatever tag is chosen.
						attribute.AttributeValue.tag = KeyFormatUtil.GetValueTag(oid);
						
						attribute.AttributeValue.content = BufferUtil.ToUtf8Bytes(value.ToText());
						NameComponent component = new NameComponent();
						component.AddChild(attribute);
						names.AddChild(component);
						complete = false;
	                    // Fresh buffers for the next attribute; complete was reset just above so
	                    // the next character starts a new label.
	                    key = new TextBuffer2();
	                    value = new TextBuffer2();
					}
				}
				index++;
			}
			return names;
		}
		
		/// <summary>
		/// Reverse lookup over OidNameTable by exact, case-sensitive comparison; an unmatched name
		/// is returned as given, which lets callers pass a dotted OID instead of a label.
		/// </summary>
		private static String GetOidForName(String name)
		{
			IEnumerator keys = RuntimeHelper.GetKeyEnumerator(OidNameTable);
			while (keys.MoveNext())
			{
				String oid = (String) keys.Current;
				String shortName = (String) RuntimeHelper.GetValue(OidNameTable, oid);
				if (name.Equals(shortName))
				{
					return oid;
				}
			}
			return name;
		}
		
		/// <summary>
		/// Returns 22 (IA5String) when the OID is any of the four listed, which include the e-mail
		/// attribute mapped to "E" above, and 19 (PrintableString) for every other OID.
		/// </summary>
		private static int GetValueTag(String oid)
		{
			if (!(!(oid.Equals("1.2.840.113549.1.9.1")) && !(oid.Equals("0.9.2342.19200300.100.1.2.25")) && !(oid.Equals("0.9.2342.19200300.100.1.3")) && !(oid.Equals("1.2.840.113549.1.9.2"))))
			{
				return 22;
			}
			return 19;
		}
		
		/// <summary>
		/// Encodes a validity time: before year 2050 the two-digit "yyMMddHHmmss" form, from 2050
		/// on the four-digit form, both ending in Z. The value is formatted as given with no
		/// conversion, so callers pass UTC, as CreateCertificate does with DateTime.UtcNow.
		/// </summary>
		public static String FormatAsn1Time(DateTime time)
		{
			String utcTime = time.ToString("yyMMddHHmmss", DateTimeFormatInfo.InvariantInfo) + "Z";
			String generalizedTime = time.ToString("yyyyMMddHHmmss", DateTimeFormatInfo.InvariantInfo) + "Z";
			if (time.Year < 2050)
			{
				return utcTime;
			}
			return generalizedTime;
		}
		
		/// <summary>
		/// Pulls key nodes out of a certificate and returns boxed RSAParameters, or null when
		/// neither side is kept. The GetRsaKey result is taken as the private side and the
		/// GetDsaKey result as the public side; the public side is dropped when GetPfxData is empty
		/// and the private side when HasPrivateKey is false. The interface casts throw
		/// InvalidCastException for objects that don't implement them.
		/// </summary>
		public static Object ReadRsaKey(Certificate2 certificate)
		{
			IBlockSource privateKey = (IBlockSource) certificate.GetRsaKey();
            IBlockCursor publicKey = (IBlockCursor) certificate.GetDsaKey();
			bool present = certificate.GetPfxData().Length > 0;
			if (!present)
			{
				publicKey = null;
			}
			present = certificate.HasPrivateKey();
			if (!present)
			{
				privateKey = null;
			}
			return KeyFormatUtil.BuildRsaParameters(privateKey, publicKey);
		}
		
		/// <summary>
		/// Fills RSAParameters from whichever sides are present, returning null only when both are
		/// null. The private side is applied second, so its modulus replaces the public one; only a
		/// private key that is also an IBlockStore supplies the exponent and CRT values, otherwise
		/// those stay null apart from an Exponent set by the public side.
		/// </summary>
		public static Object BuildRsaParameters(IBlockSource privateKey, IBlockCursor publicKey)
		{
			bool present = privateKey != null || publicKey != null;
			if (!present)
			{
				return null;
			}
			RSAParameters parameters = default(RSAParameters);
			present = publicKey == null;
			if (!present)
			{
				parameters.Modulus = KeyFormatUtil.GetIntegerBytes(publicKey.GetNode());
				parameters.Exponent = KeyFormatUtil.GetIntegerBytes(publicKey.PublicExponent());
			}
			present = privateKey == null;
			if (!present)
			{
				parameters.Modulus = KeyFormatUtil.GetIntegerBytes(privateKey.GetNode());
				parameters.D = KeyFormatUtil.GetIntegerBytes(privateKey.SecondValue());
				present = !(privateKey is IBlockStore);
				if (!present)
				{
                    IBlockStore store = (IBlockStore) privateKey;
					parameters.Exponent = KeyFormatUtil.GetIntegerBytes(store.GetNodeD());
					parameters.P = KeyFormatUtil.GetIntegerBytes(store.GetNodeE());
					parameters.Q = KeyFormatUtil.GetIntegerBytes(store.GetNodeF());
					parameters.DP = KeyFormatUtil.GetIntegerBytes(store.GetNodeG());
					parameters.DQ = KeyFormatUtil.GetIntegerBytes(store.GetNodeH());
					parameters.InverseQ = KeyFormatUtil.GetIntegerBytes(store.GetNodeI());
				}
			}
			return parameters;
		}
		
		/// <summary>
		/// Mirrors ReadRsaKey for DSA: the same certificate getters and the same PFX-data and
		/// private-key checks, cast to the DSA reader and writer interfaces instead.
		/// </summary>
		public static Object ReadDsaKey(Certificate2 certificate)
		{
			IBlockReader privateKey = (IBlockReader) certificate.GetRsaKey();
			IBlockWriter publicKey = (IBlockWriter) certificate.GetDsaKey();
			bool present = certificate.GetPfxData().Length > 0;
			if (!present)
			{
				publicKey = null;
			}
			present = certificate.HasPrivateKey();
			if (!present)
			{
				privateKey = null;
			}
			return KeyFormatUtil.BuildDsaParameters(privateKey, publicKey);
		}
		
		/// <summary>
		/// The public side gives Y and the private side gives X. The domain values P, Q and G come
		/// from the private side when it is present, because it is assigned last, otherwise from
		/// the public side; if CreateBlockSet yields null they stay null. Returns null only when
		/// both inputs are null.
		/// </summary>
		public static Object BuildDsaParameters(IBlockReader privateKey, IBlockWriter publicKey)
		{
			bool present = privateKey != null || publicKey != null;
			if (!present)
			{
				return null;
			}
			DSAParameters parameters = default(DSAParameters);
			INodeSet domain = null;
			present = publicKey == null;
			if (!present)
			{
				parameters.Y = KeyFormatUtil.GetIntegerBytes(publicKey.PublicValue());
				domain = publicKey.CreateBlockSet();
			}
			present = privateKey == null;
			if (!present)
			{
				parameters.X = KeyFormatUtil.GetIntegerBytes(privateKey.PrivateValue());
				domain = privateKey.CreateBlockSet();
			}
			present = domain == null;
			if (!present)
			{
				parameters.P = KeyFormatUtil.GetIntegerBytes(domain.GetNodeA());
				parameters.G = KeyFormatUtil.GetIntegerBytes(domain.GetNodeC());
				parameters.Q = KeyFormatUtil.GetIntegerBytes(domain.GetNodeB());
			}
			return parameters;
		}
		
		/// <summary>
		/// Fits each value to the fixed width implied by P using PadToLength, so the XML export
		/// writes fixed-size fields. The key size rounds P's bit length plus 8 down to a multiple
		/// of 64: a 129-byte P with a sign byte gives (1032+8)/64*64 = 1024 bits, and a 128-byte P
		/// gives 1024 as well. P must be non-null.
		/// </summary>
		public static void NormalizeDsaParameters(ref DSAParameters parameters)
		{
			int keyBits = (((parameters.P.Length * 8) + 8) / 64) * 64;
			parameters.Y = KeyFormatUtil.PadToLength(keyBits / 8, parameters.Y);
			parameters.G = KeyFormatUtil.PadToLength(keyBits / 8, parameters.G);
			parameters.P = KeyFormatUtil.PadToLength(keyBits / 8, parameters.P);
			int subprimeBits;
			// The subprime width follows key size: under 2048 bits Q and X become 20 bytes, under
			// 3072 bits 28 bytes, otherwise 32 bytes. J is left untouched.
			bool large = keyBits >= 2048;
			if (!large)
			{
				subprimeBits = 160;
			}
			else
			{
				large = keyBits >= 3072;
				if (!large)
				{
					subprimeBits = 224;
				}
				else
				{
					subprimeBits = 256;
				}
			}
			parameters.Q = KeyFormatUtil.PadToLength(subprimeBits / 8, parameters.Q);
			parameters.X = KeyFormatUtil.PadToLength(subprimeBits / 8, parameters.X);
		}
		
		/// <summary>
		/// Rounds the modulus byte length to the nearest multiple of 8, rounding up when the
		/// remainder is 4 or more, then fits modulus and D to that width and the CRT values to half
		/// of it. 129 bytes (remainder 1) gives 128 bytes, i.e. 1024 bits, and 127 bytes (remainder
		/// 7) gives 120+8 = 128 as well. Exponent is not touched, and a null modulus leaves every
		/// field unchanged.
		/// </summary>
		public static void NormalizeRsaParameters(ref RSAParameters parameters)
		{
            if (parameters.Modulus == null)
                return;
            int keyBits = (((parameters.Modulus.Length - (parameters.Modulus.Length % 8)) + ((parameters.Modulus.Length % 8) < 4 ? 0 : 8)) * 8);
			parameters.Modulus = KeyFormatUtil.PadToLength(keyBits / 8, parameters.Modulus);
			parameters.D = KeyFormatUtil.PadToLength(keyBits / 8, parameters.D);
			parameters.P = KeyFormatUtil.PadToLength(keyBits / 16, parameters.P);
			parameters.Q = KeyFormatUtil.PadToLength(keyBits / 16, parameters.Q);
			parameters.DQ = KeyFormatUtil.PadToLength(keyBits / 16, parameters.DQ);
			parameters.InverseQ = KeyFormatUtil.PadToLength(keyBits / 16, parameters.InverseQ);
			parameters.DP = KeyFormatUtil.PadToLength(keyBits / 16, parameters.DP);
		}
		
		/// <summary>
		/// Returns data fitted to length bytes as a big-endian number: shorter input is left-padded
		/// with zeros, longer input loses its leading bytes. For length 4, {1,2,3} becomes
		/// {0,1,2,3}; for length 2, {0,5,6} becomes {5,6}. Equal length returns the same array, and
		/// null stays null.
		/// </summary>
		public static byte[] PadToLength(int length, byte[] data)
		{
			bool isNull = data == null;
			if (isNull)
			{
				return null;
			}
			int difference = length - data.Length;
			bool same = difference == 0;
			if (!same)
			{
                // data.Length + difference equals length; when shrinking, the first -difference
                // source bytes are skipped.
                byte[] result = new byte[data.Length + difference];
				bool shrink = difference <= 0;
				if (!shrink)
				{
					TimeHelper.SafeCopy(data, 0, result, difference, data.Length);
				}
				else
				{
					TimeHelper.SafeCopy(data, -difference, result, 0, result.Length);
				}
				return result;
			}
			else
			{
				return data;
			}
		}
		
		/// <summary>
		/// Key type 1 takes the RSA path and 2 the DSA path; a null certificate, any other type, or
		/// a key with neither side kept gives an empty string rather than an exception.
		/// </summary>
		public static String ExportKeyXml(Certificate2 certificate, bool includePrivate)
		{
			bool check = certificate == null;
			if (check)
			{
				return "";
			}
			check = certificate.GetKeyType() == 1;
			if (!check)
			{
				check = certificate.GetKeyType() == 2;
				if (!check)
				{
					return "";
				}
				Object dsaKey = KeyFormatUtil.ReadDsaKey(certificate);
				check = dsaKey == null;
				if (!check)
				{
					DSAParameters dsaParameters = (DSAParameters) dsaKey;
					return KeyFormatUtil.DsaToXml(dsaParameters, includePrivate);
				}
				return "";
			}
			Object rsaKey = KeyFormatUtil.ReadRsaKey(certificate);
			check = rsaKey == null;
			if (!check)
			{
				RSAParameters rsaParameters = (RSAParameters) rsaKey;
				return KeyFormatUtil.RsaToXml(rsaParameters, includePrivate);
			}
			return "";
		}
		
		/// <summary>
		/// parameters is a by-value copy, so normalizing it never changes the caller's struct.
		/// AppendElement omits null or empty values, so a public-only key yields just Modulus and
		/// Exponent even when includePrivate is true.
		/// </summary>
		public static String RsaToXml(RSAParameters parameters, bool includePrivate)
		{
			TextBuffer2 buffer = new TextBuffer2();
			KeyFormatUtil.NormalizeRsaParameters(ref parameters);
			buffer.AppendString("<RSAKeyValue>");
			KeyFormatUtil.AppendElement(buffer, "Modulus", parameters.Modulus);
			KeyFormatUtil.AppendElement(buffer, "Exponent", parameters.Exponent);
			if (includePrivate)
			{
				KeyFormatUtil.AppendElement(buffer, "P", parameters.P);
				KeyFormatUtil.AppendElement(buffer, "Q", parameters.Q);
				KeyFormatUtil.AppendElement(buffer, "DP", parameters.DP);
				KeyFormatUtil.AppendElement(buffer, "DQ", parameters.DQ);
				KeyFormatUtil.AppendElement(buffer, "InverseQ", parameters.InverseQ);
				KeyFormatUtil.AppendElement(buffer, "D", parameters.D);
			}
			buffer.AppendString("</RSAKeyValue>");
			return buffer.ToText();
		}
		
		/// <summary>
		/// Same pattern as RsaToXml: normalize the copy, then write P, Q, G, Y and J, and X only
		/// when includePrivate is set; Seed and Counter are never written.
		/// </summary>
		public static String DsaToXml(DSAParameters parameters, bool includePrivate)
		{
			KeyFormatUtil.NormalizeDsaParameters(ref parameters);
			TextBuffer2 buffer = new TextBuffer2();
			buffer.AppendString("<DSAKeyValue>");
            KeyFormatUtil.AppendElement(buffer, "P", parameters.P);
            KeyFormatUtil.AppendElement(buffer, "Q", parameters.Q);
            KeyFormatUtil.AppendElement(buffer, "G", parameters.G);
            KeyFormatUtil.AppendElement(buffer, "Y", parameters.Y);
            KeyFormatUtil.AppendElement(buffer, "J", parameters.J);
			if (includePrivate)
			{
                KeyFormatUtil.AppendElement(buffer, "X", parameters.X);
			}
			buffer.AppendString("</DSAKeyValue>");
			return buffer.ToText();
		}
		
		/// <summary>
		/// Writes &lt;name&gt;base64&lt;/name&gt; for a non-empty value and nothing for null or
		/// empty, so missing key parts vanish from the XML instead of showing as empty elements.
		/// </summary>
		private static void AppendElement(TextBuffer2 buffer, String name, byte[] value)
		{
			bool empty = value == null;
			if (!empty)
			{
				empty = value.Length <= 0;
				if (!empty)
				{
					buffer.AppendString("<" + name + ">");
					buffer.AppendString(BufferUtil.GetString(BufferUtil.Base64Encode(value, false)));
					buffer.AppendString("</" + name + ">");
				}
			}
		}
		
		/// <summary>
		/// Null in, null out, so optional key parts stay null through BuildRsaParameters and
		/// BuildDsaParameters.
		/// </summary>
		private static byte[] GetIntegerBytes(Asn1Integer value)
		{
			bool isNull = value == null;
			if (isNull)
			{
				return null;
			}
			return value.ToByteArray();
		}
		
		/// <summary>
		/// Reads a whole file into a buffer sized from the file length up front. Open failure
		/// throws code 303; a read failure, or a file shorter than its reported length, throws code
		/// 305. An empty file returns an empty array.
		/// </summary>
		public static byte[] ReadAllBytes(String path)
		{
            FileByteStream stream = null;
			try
			{
				stream = new FileByteStream(path);
			}
			catch (IOException)
			{
                String message = "Could not open file (" + path + ").";
				throw new CodedException(303, message);
			}
            // The length comes from a separate TempFile object on the same path, not from the open
            // stream.
            TempFile file = new TempFile(path);
            byte[] data = new byte[(int) file.Length()];
            int read = 0;
            int total = 0;
			try
			{
                // Read is called before the fullness test; once total reaches the length it is
                // asked for zero bytes, and the && test then ends the loop whatever Read returns.
                while ((read = stream.Read(data, total, data.Length - total)) > 0 && total < data.Length)
                {
                    total += read;
                }
            }
			catch (IOException)
			{
                throw new CodedException(305, "Could not read file contents (" + path + ").");
			}
			finally
			{
				// Close errors are swallowed, so they neither replace a 305 thrown above nor spoil
				// a read that succeeded.
				try
				{
					stream.CloseStream();
				}
				catch (IOException)
				{
				}
			}
			// A file that shrank after its length was taken leaves total short and is reported as
			// unexpected EOF.
			bool incomplete = total < data.Length;
			if (incomplete)
			{
				String message = "Could not read file contents: reached unexpected EOF (" + path + ").";
				throw new CodedException(305, message);
			}
			return data;
		}
		
		/// <summary>
		/// Hashes data with the named algorithm and returns hex text; null or empty data gives an
		/// empty string. Any failure, including an unknown name for which HashAlgorithm.Create
		/// returns null, is swallowed and leaves hash as ChannelState.EmptyBytes, which is then
		/// encoded instead.
		/// </summary>
		public static String ComputeHashHex(String algorithm, byte[] data)
		{
			bool empty = data == null || !(data.Length > 0);
			if (empty)
			{
				return "";
			}
			byte[] hash = ChannelState.EmptyBytes;
			try
			{
				HashAlgorithm hasher = HashAlgorithm.Create(algorithm);
				hash = hasher.ComputeHash(data);
			}
			catch (System.Exception)
			{
			}
			return BufferUtil.ToHexText(BufferUtil.Encode(8, hash, 0, hash.Length));
		}
		
		// SshCertificateStore's name for ExtractPemData.
		protected internal static byte[] DecodeSshKeyBlob(byte[] data)
		{
			return ExtractPemData(data);
		}
		
		/// <summary>
		/// Looks for the first PEM block in the text form of data, converts its base64 body (group
		/// 9) with BufferUtil.ToBytes and passes the result through EnsureSignPrefix. Input with no
		/// PEM block is returned unchanged.
		/// </summary>
		protected internal static byte[] ExtractPemData(byte[] data)
		{
			MatchReplacer match = KeyFormatUtil.PemBlockRegex.Match(BufferUtil.GetString(data));
			bool noMatch = !match.HasMatch();
			if (noMatch)
			{
				return data;
			}
			return KeyFormatUtil.EnsureSignPrefix(BufferUtil.ToBytes(match.GetGroup(9)));
		}
		
		/// <summary>
		/// Leaves data as it is when BufferUtil.HasSignPrefix finds the prefix; otherwise returns
		/// the result of BufferUtil.AddSignPrefix.
		/// </summary>
		public static byte[] EnsureSignPrefix(byte[] data)
		{
			bool missing = !BufferUtil.HasSignPrefix(data);
			if (missing)
			{
				data = BufferUtil.AddSignPrefix(1, data);
			}
			return data;
		}
		
		/// <summary>
		/// Shorthand for DecryptPemBlockWithParams without a digest name, with zero iterations and
		/// no explicit IV.
		/// </summary>
		public static byte[] DecryptPemBlock(byte[] data, String password, String algorithm, byte[] saltOrIv, bool deriveIv)
		{
			return KeyFormatUtil.DecryptPemBlockWithParams(data, password, algorithm, saltOrIv, deriveIv, null, 0, null);
		}
		
		/// <summary>
		/// Decrypts a password-protected PEM body; a null or "none" algorithm returns data
		/// untouched. Otherwise the name picks the cipher: the three triple-DES spellings use a
		/// 24-byte key, "AES-128-CBC" a 16-byte key, and any other name throws code 271. Every
		/// failure after the cipher is set up is rethrown as code 271 carrying the inner message.
		/// </summary>
		public static byte[] DecryptPemBlockWithParams(byte[] data, String password, String algorithm, byte[] saltOrIv, bool deriveIv, String digestName, int iterationCount, byte[] explicitIv)
		{
			bool skip = algorithm == null || BufferUtil.EqualsIgnoreCase(algorithm, "none");
			if (!skip)
			{
				SymmetricAlgorithm cipher = null;
                byte[] key = null;
                byte[] derivedIv = null;
                String cipherName = "";
				int keyLength = 0;
				// The triple-DES names are compared case-sensitively, unlike the "none" and AES
				// checks.
				skip = !algorithm.Equals("DES-EDE3-CBC") && !algorithm.Equals("3des-cbc") && !algorithm.Equals("DES-EDE3-CFB");
				if (!skip)
				{
					cipherName = "3des";
					keyLength = 24;
				}
				else
				{
					skip = !BufferUtil.EqualsIgnoreCase(algorithm, "AES-128-CBC");
					if (!skip)
					{
						cipherName = "aes";
						keyLength = 16;
					}
					else
					{
                        String message = "Cannot open certificate store: unknown algorithm identifer \"" + algorithm + "\".";
						throw new CodedException(271, message);
					}
				}
				key = new byte[keyLength];
				skip = !deriveIv;
				if (!skip)
				{
					derivedIv = new byte[8];
				}
				try
				{
					cipher = AlgorithmHelper.CreateCipher(cipherName);
				}
				catch (System.Exception ex)
				{
					throw new CodedException(271, CodedException.GetMessage(ex));
				}
				// Only names ending in "CFB" get CFB mode and every other accepted name uses CBC.
				// Padding is switched off, so any padding bytes stay in the returned data for the
				// caller to strip.
				AlgorithmHelper.SetMode(cipher, (algorithm.EndsWith("CFB") ? CipherMode.CFB : CipherMode.CBC));
				AlgorithmHelper.SetPadding(cipher, PaddingMode.None);
				try
				{
                    CipherParameters parameters = new CipherParameters();
					skip = digestName == null;
					if (!skip)
						parameters.SetDigestName(digestName);
					parameters.SetPassword(password);
					// A salt longer than 8 bytes is cut to its first 8, so a 16-byte value uses
					// bytes 0 to 7; 8 bytes or fewer, or null, are passed as given.
					skip = saltOrIv == null || !(saltOrIv.Length > 8);
					if (!skip)
					{
						parameters.SetSalt(BufferUtil.CopyRange(saltOrIv, 0, 8));
					}
					else
					{
						parameters.SetSalt(saltOrIv);
					}
					// Fills key, and derivedIv when deriveIv is set, from the password and salt;
					// iterationCount is 0 when called through DecryptPemBlock.
					parameters.DeriveKey(iterationCount, key, derivedIv, deriveIv);
					// IV priority: a non-empty explicitIv wins, then the derived IV when deriveIv
					// is set, else the full saltOrIv rather than the 8-byte salt cut above.
					byte[] iv = deriveIv ? derivedIv : saltOrIv;
					skip = explicitIv == null || !(explicitIv.Length > 0);
					if (!skip)
						iv = explicitIv;
                    ICryptoTransform decryptor = cipher.CreateDecryptor(key, iv);
					data = decryptor.TransformFinalBlock(data, 0, data.Length);
				}
				catch (System.Exception ex)
				{
                    String message = "Cannot open certificate store: could not decrypt data (" + CodedException.GetMessage(ex) + ").";
					throw new CodedException(271, message);
				}
			}
			return data;
		}
		
		/// <summary>
		/// Decrypts a PuTTY private-key section. null or "none" returns data unchanged; after
		/// lowercasing only "aes256-cbc" is accepted and any other name throws code 271. The
		/// 32-byte AES key is the SHA-1 of a 4-byte zero counter followed by the passphrase bytes,
		/// then the first 12 bytes of the SHA-1 of counter 1 followed by the passphrase, and the IV
		/// is 16 zero bytes.
		/// </summary>
		public static byte[] DecryptPuttyPrivate(byte[] data, String passphrase, String algorithm)
		{
			bool skip = algorithm == null || BufferUtil.EqualsIgnoreCase(algorithm, "none");
			if (!skip)
			{
				algorithm = algorithm.ToLower();
				SymmetricAlgorithm cipher = null;
				skip = !algorithm.Equals("aes256-cbc");
				if (!skip)
				{
					try
					{
						cipher = AlgorithmHelper.CreateCipher("aes");
					}
					catch (System.Exception ex)
					{
						throw new CodedException(271, CodedException.GetMessage(ex));
					}
					AlgorithmHelper.SetMode(cipher, CipherMode.CBC);
					try
					{
                        byte[] passphraseBytes = BufferUtil.ToPasswordBytes(passphrase);
                        byte[] key = new byte[32];
                        Sha1Digest sha1 = new Sha1Digest();
                        byte[] counter = new byte[4];
						// TransformBlock also copies its input into the output buffer, so the
						// counter bytes land in key[0..3], and later key[20..23], for a moment;
						// the hash copy after each digest overwrites them, so that copy must stay
						// after TransformFinalBlock.
						sha1.TransformBlock(counter, 0, 4, key, 0);
						sha1.TransformFinalBlock(passphraseBytes, 0, passphraseBytes.Length);
						RuntimeHelper.CopyBytes(AlgorithmHelper.GetHashValue(sha1), 0, key, 0, 20);
						// Resets the digest so the second hash starts fresh instead of continuing
						// the first.
						sha1.Initialize();
						counter = new byte[4];
						counter[3] = 1;
						sha1.TransformBlock(counter, 0, 4, key, 20);
						sha1.TransformFinalBlock(passphraseBytes, 0, passphraseBytes.Length);
						RuntimeHelper.CopyBytes(AlgorithmHelper.GetHashValue(sha1), 0, key, 20, 12);
                        // The cipher's padding mode is left as AlgorithmHelper.CreateCipher set
                        // it; only the mode was changed above.
                        ICryptoTransform decryptor = cipher.CreateDecryptor(key, new byte[16]);
						data = decryptor.TransformFinalBlock(data, 0, data.Length);
					}
					catch (System.Exception ex)
					{
						String message = "Cannot open certificate store: could not decrypt data (" + CodedException.GetMessage(ex) + ").";
						throw new CodedException(271, message);
					}
				}
				else
				{
					String message = "Cannot open certificate store: unknown algorithm identifer \"" + algorithm + "\".";
					throw new CodedException(271, message);
				}
			}
			return data;
		}
		
		/// <summary>
		/// Encodes the RSA private key as a version-0 structure of modulus, exponents, primes and
		/// CRT values, each passed through PrependZeroByte so none reads as negative. The encoded
		/// bytes become the MacData content of a version-0 Pfx whose AuthSafe algorithm is the RSA
		/// OID used in CreatePkcs12Store. All eight RSAParameters fields must be non-null and
		/// non-empty.
		/// </summary>
		private static Pfx BuildRsaPrivateKeyInfo(RSAParameters parameters)
		{
			AuthenticatedSafe privateKey = new AuthenticatedSafe();
			privateKey.Version.IntValue = 0;
			privateKey.Modulus.content = KeyFormatUtil.PrependZeroByte(parameters.Modulus);
			privateKey.PublicExponent.content = KeyFormatUtil.PrependZeroByte(parameters.Exponent);
			privateKey.PrivateExponent.content = KeyFormatUtil.PrependZeroByte(parameters.D);
			privateKey.Prime1.content = KeyFormatUtil.PrependZeroByte(parameters.P);
			privateKey.Prime2.content = KeyFormatUtil.PrependZeroByte(parameters.Q);
			privateKey.Exponent1.content = KeyFormatUtil.PrependZeroByte(parameters.DP);
			privateKey.Exponent2.content = KeyFormatUtil.PrependZeroByte(parameters.DQ);
			privateKey.Coefficient.content = KeyFormatUtil.PrependZeroByte(parameters.InverseQ);
			privateKey.Items.flagged = false;
			Pfx keyInfo = new Pfx();
			keyInfo.Version.IntValue = 0;
			keyInfo.AuthSafe.Algorithm.Id = "1.2.840.113549.1.1.1";
			keyInfo.MacData.content = privateKey.GetBytes();
			keyInfo.OptionalTag.flagged = true;
			return keyInfo;
		}
		
		/// <summary>
		/// DSA counterpart: P, Q and G become the algorithm parameters next to the DSA OID, and
		/// only X is encoded as the key content. G, P, Q and X must be non-empty.
		/// </summary>
		private static Pfx BuildDsaPrivateKeyInfo(DSAParameters parameters)
		{
			KeyDerivationParams domain = new KeyDerivationParams();
			domain.Generator.content = KeyFormatUtil.PrependZeroByte(parameters.G);
			domain.Prime.content = KeyFormatUtil.PrependZeroByte(parameters.P);
			domain.Subprime.content = KeyFormatUtil.PrependZeroByte(parameters.Q);
			PfxVersion privateValue = new PfxVersion();
			privateValue.content = KeyFormatUtil.PrependZeroByte(parameters.X);
			Pfx keyInfo = new Pfx();
			keyInfo.Version.IntValue = 0;
			keyInfo.AuthSafe.Algorithm.Id = "1.2.840.10040.4.1";
			keyInfo.AuthSafe.Parameters = domain;
			keyInfo.MacData.content = privateValue.GetBytes();
			keyInfo.OptionalTag.flagged = true;
			return keyInfo;
		}
		
		/// <summary>
		/// Builds a complete password-protected PKCS#12 blob around a freshly generated key pair of
		/// keySize bits. The key is DSA when the issuer's key algorithm, or failing that info's key
		/// algorithm, is "X957_DSA", and RSA otherwise. The result holds two safes, the private key
		/// as a shrouded key bag and the new certificate plus the issuer's chain as an encrypted
		/// certificate set, with an HMAC over both.
		/// </summary>
		public static byte[] CreatePkcs12Store(String subject, int serialNumber, String password, int validDays, Certificate2 issuer, CertificateInfo info, ObjectList extensions, int keySize, String signatureAlgorithm)
		{
			String keyAlgorithm = "1.2.840.113549.1.1.1";
			String signatureOid = KeyFormatUtil.GetSignatureAlgorithmOid(signatureAlgorithm);
			// When issuer is non-null but not DSA, the else branch still consults info, so either
			// source can switch the key to DSA.
			bool skip = issuer == null || !issuer.GetKeyAlgorithmOid().Equals("X957_DSA");
			if (!skip)
			{
				keyAlgorithm = "1.2.840.10040.4.1";
				signatureOid = "1.2.840.10040.4.3";
			}
			else
			{
				skip = info == null || !info.GetKeyAlgorithm().Equals("X957_DSA");
				if (!skip)
				{
					keyAlgorithm = "1.2.840.10040.4.1";
					signatureOid = "1.2.840.10040.4.3";
				}
			}
			AsymmetricAlgorithm provider = null;
            object keyParameters = null;
			Pfx privateKeyInfo = null;
			skip = !keyAlgorithm.Equals("1.2.840.113549.1.1.1");
			if (!skip)
			{
				provider = new RsaProvider();
				provider.KeySize = keySize;
				// ExportParameters(true) includes the private values; the same struct goes to
				// CreateCertificate, which signs with it when no issuer is given.
				RSAParameters rsaParameters = ((RsaProvider) provider).ExportParameters(true);
				privateKeyInfo = KeyFormatUtil.BuildRsaPrivateKeyInfo(rsaParameters);
				keyParameters = rsaParameters;
			}
			else
			{
				skip = !keyAlgorithm.Equals("1.2.840.10040.4.1");
				if (!skip)
				{
					provider = new DsaProvider();
					provider.KeySize = keySize;
					DSAParameters dsaParameters = ((DsaProvider) provider).ExportKey(true);
					privateKeyInfo = KeyFormatUtil.BuildDsaPrivateKeyInfo(dsaParameters);
					keyParameters = dsaParameters;
				}
			}
			VersionedSafeInfo pbeParameters = new VersionedSafeInfo();
			byte[] salt = AlgorithmHelper.CreateBuffer(8);
			AlgorithmHelper.FillRandom(salt);
			pbeParameters.Version.content = salt;
			// Eight random salt bytes and 2000 iterations; the salt array is shared by reference
			// with pbeParameters, which matters when it is refilled below.
			pbeParameters.SafeInfoValue.IntValue = 2000;
			Pkcs7DataContent keyBag = new Pkcs7DataContent();
			keyBag.EncryptionAlgorithm.Algorithm.Id = "1.2.840.113549.1.12.1.3";
			keyBag.EncryptionAlgorithm.Parameters = pbeParameters;
			// By EncryptWithPassword, this OID derives a 192-bit key and uses triple DES.
			byte[] encryptedKey = KeyFormatUtil.EncryptWithPassword(privateKeyInfo.GetBytes(), "1.2.840.113549.1.12.1.3", pbeParameters.Version.content, pbeParameters.SafeInfoValue.IntValue, password);
			keyBag.EncryptedData.content = encryptedKey;
			SafeBagAttribute localKeyId = new SafeBagAttribute();
			localKeyId.AttributeType.Id = "1.2.840.113549.1.9.21";
			Asn1OctetString keyIdValue = new Asn1OctetString();
			// The same localKeyId attribute object is also attached to the certificate bag, tying
			// key and certificate together; its value is a fixed constant, so every store built
			// here carries the same ID.
			keyIdValue.content = BufferUtil.IntToBytes(16777216);
			localKeyId.Values.AddChild(keyIdValue);
			SafeBagAttribute friendlyName = new SafeBagAttribute();
			friendlyName.AttributeType.Id = "1.2.840.113549.1.9.20";
            String nameText = "";
            // The friendly name is 18 random decimal digits; Random.Next(0, 9) excludes its upper
            // bound, so each digit is 0 to 8.
            Random random = new Random();
            int index = 0;
            while (index < 18)
			{
				nameText = nameText + random.Next(0, 9);
				index++;
			}
			Asn1Object nameValue = new Asn1Object();
			// Tag 30 (BMPString) carries the name as UTF-16 big-endian bytes.
			nameValue.SetTag(30);
			nameValue.content = BufferUtil.GetEncodedBytes(nameText, "UTF-16BE");
			friendlyName.Values.AddChild(nameValue);
			SafeContentsEntry shroudedKeyBag = new SafeContentsEntry();
			shroudedKeyBag.ContentTypeOid.Id = "1.2.840.113549.1.12.10.1.2";
			shroudedKeyBag.ContentValue.Inner = keyBag;
			shroudedKeyBag.BagAttributeSet.AddChild(localKeyId);
			shroudedKeyBag.BagAttributeSet.AddChild(friendlyName);
			SafeContentsList keyContents = new SafeContentsList();
			keyContents.AddChild(shroudedKeyBag);
			BerOctetStringParser keyData = new BerOctetStringParser();
			// keyContents is encoded here, before the salt array is refilled below; encoding it
			// after the refill would write the certificate salt into the key bag's parameters
			// while the key stays encrypted under the old salt.
			keyData.content = keyContents.GetBytes();
			ContentInfo keyContentInfo = new ContentInfo();
			keyContentInfo.ContentType.Id = "1.2.840.113549.1.7.1";
			keyContentInfo.Content.Inner = keyData;
			SignedDataWrapper certificate = KeyFormatUtil.CreateCertificate(keyParameters, subject, serialNumber, validDays, issuer, extensions, signatureAlgorithm);
			SecretValue certificateValue = new SecretValue();
			certificateValue.content = certificate.GetBytes();
			SafeContentsList certificateContents = new SafeContentsList();
			// The new certificate goes in first with the shared localKeyId; chain certificates
			// from issuer.GetChain follow without attributes.
			KeyFormatUtil.AddCertificateBag(certificateContents, localKeyId, certificateValue);
			skip = issuer == null;
			if (!skip)
			{
				Certificate2[] chain = issuer.GetChain();
				index = 0;
				while (index < chain.Length)
				{
					SecretValue chainValue = new SecretValue();
					chainValue.content = chain[index].GetNativeBytes();
					KeyFormatUtil.AddCertificateBag(certificateContents, null, chainValue);
					index++;
				}
			}
			// Refills the shared salt array in place, so the certificate safe gets a fresh salt
			// while reusing the 2000-iteration parameter object.
			AlgorithmHelper.FillRandom(salt);
			pbeParameters.Version.content = salt;
			ContentEnvelope envelope = new ContentEnvelope();
			envelope.ContentType.IntValue = 0;
			envelope.Envelope.ContentOid.Id = "1.2.840.113549.1.7.1";
			envelope.Envelope.EncryptionAlgorithm.Algorithm.Id = "1.2.840.113549.1.12.1.6";
			envelope.Envelope.EncryptionAlgorithm.Parameters = pbeParameters;
			// By EncryptWithPassword, this OID derives a 40-bit key and uses RC2.
			envelope.Envelope.EncryptedContent.content = KeyFormatUtil.EncryptWithPassword(certificateContents.GetBytes(), "1.2.840.113549.1.12.1.6", pbeParameters.Version.content, pbeParameters.SafeInfoValue.IntValue, password);
			ContentInfo certificateContentInfo = new ContentInfo();
			certificateContentInfo.ContentType.Id = "1.2.840.113549.1.7.6";
			certificateContentInfo.Content.Inner = envelope;
			ContentInfoList authenticatedSafe = new ContentInfoList();
			authenticatedSafe.AddChild(keyContentInfo);
			authenticatedSafe.AddChild(certificateContentInfo);
			EncryptedContentData macData = new EncryptedContentData();
			macData.EncryptedContentInfo.DigestAlgorithm.Algorithm.Id = "1.3.14.3.2.26";
			macData.EncryptedContentInfo.DigestAlgorithm.Parameters.SetFlagged(false);
			// The MAC uses its own 20-byte random salt with the SHA-1 digest OID.
			salt = new byte[20];
			AlgorithmHelper.FillRandom(salt);
			macData.Version.content = salt;
			// authenticatedSafe is encoded twice, here for the MAC and below for the content; the
			// MAC matches only because both encodings of the same unchanged objects are identical.
			macData.EncryptedContentInfo.Digest.content = KeyFormatUtil.ComputeMac(authenticatedSafe.GetBytes(), salt, password);
			macData.OptionalAttributes.SetFlagged(false);
			AuthSafeEntry pfx = new AuthSafeEntry();
			// Version 3 outer structure: the authenticated safe wrapped as data content, with the
			// MAC data attached.
			pfx.Version.IntValue = 3;
			pfx.ContentInfoValue.ContentType.Id = "1.2.840.113549.1.7.1";
			pfx.ContentInfoValue.Content.Inner = new Asn1OctetString(authenticatedSafe.GetBytes());
			pfx.OptionalData = macData;
			return pfx.GetBytes();
		}
		
		/// <summary>
		/// Builds and signs a version-3 certificate (version field value 2) for keyParameters,
		/// which must be a boxed RSAParameters or DSAParameters. The issuer name comes from
		/// issuer.GetIdentifier(), or from subject when issuer is null, giving a self-signed
		/// certificate. Validity runs from now to now plus validDays in UTC. With an issuer the
		/// issuer's key signs; without one the new key signs itself.
		/// </summary>
		public static SignedDataWrapper CreateCertificate(Object keyParameters, String subject, int serialNumber, int validDays, Certificate2 issuer, ObjectList extensions, String signatureAlgorithm)
		{
			String keyAlgorithm = "1.2.840.113549.1.1.1";
            String signatureOid = KeyFormatUtil.GetSignatureAlgorithmOid(signatureAlgorithm);
			// The key algorithm follows the boxed type, and DSA also forces the DSA signature OID,
			// ignoring signatureAlgorithm.
			bool skip = !(keyParameters is DSAParameters);
			if (!skip)
			{
				keyAlgorithm = "1.2.840.10040.4.1";
				signatureOid = "1.2.840.10040.4.3";
			}
			Asn1Int version = new Asn1Int();
			version.IntValue = 2;
			SignedDataWrapper certificate = new SignedDataWrapper();
			certificate.SignedDataValue.VersionField.Inner = version;
			certificate.SignedDataValue.SerialNumber.content = new Asn1Integer(1, BufferUtil.IntToBytes(serialNumber)).ToByteArray();
			skip = issuer == null;
			if (!skip)
			{
				certificate.SignedDataValue.Issuer.Names = KeyFormatUtil.ParseDistinguishedName(issuer.GetIdentifier());
			}
			else
			{
				certificate.SignedDataValue.Issuer.Names = KeyFormatUtil.ParseDistinguishedName(subject);
			}
			certificate.SignedDataValue.Validity.NotBefore.TimeText = KeyFormatUtil.FormatAsn1Time(DateTime.UtcNow);
			certificate.SignedDataValue.Validity.NotAfter.TimeText = KeyFormatUtil.FormatAsn1Time(DateTime.UtcNow.AddDays((double) validDays));
			certificate.SignedDataValue.Subject.Names = KeyFormatUtil.ParseDistinguishedName(subject);
			byte[] encoded = null;
			skip = !keyAlgorithm.Equals("1.2.840.113549.1.1.1");
			if (!skip)
			{
				RSAParameters rsaParameters = (RSAParameters) keyParameters;
				IntegerPair publicKey = new IntegerPair();
				publicKey.Second.content = rsaParameters.Exponent;
				publicKey.First.content = rsaParameters.Modulus;
				encoded = publicKey.GetBytes();
                // The subject key bits get a leading zero byte, the BIT STRING unused-bits count,
                // ahead of the encoded key.
                byte[] keyBits = new byte[encoded.Length + 1];
				TimeHelper.SafeCopy(encoded, 0, keyBits, 1, encoded.Length);
				certificate.SignedDataValue.SubjectPublicKey.KeyAlgorithm.Algorithm.Id = "1.2.840.113549.1.1.1";
				certificate.SignedDataValue.SubjectPublicKey.KeyBits.content = keyBits;
				certificate.SignedDataValue.SubjectPublicKey.KeyValue = publicKey;
				certificate.SignedDataValue.SignatureAlgorithm.Algorithm.Id = signatureOid;
			}
			else
			{
				skip = !keyAlgorithm.Equals("1.2.840.10040.4.1");
				if (!skip)
				{
					DSAParameters dsaParameters = (DSAParameters) keyParameters;
					// For DSA the domain P, Q and G go into the key algorithm parameters and only
					// Y is encoded as the key; each is given a sign byte by PrependZeroByte where
					// needed.
					KeyDerivationParams domain = new KeyDerivationParams();
					domain.Generator.content = KeyFormatUtil.PrependZeroByte(dsaParameters.G);
					domain.Prime.content = KeyFormatUtil.PrependZeroByte(dsaParameters.P);
					domain.Subprime.content = KeyFormatUtil.PrependZeroByte(dsaParameters.Q);
					Asn1RawInteger publicValue = new Asn1RawInteger();
					publicValue.content = KeyFormatUtil.PrependZeroByte(dsaParameters.Y);
					encoded = publicValue.GetBytes();
					byte[] keyBits = new byte[encoded.Length + 1];
					TimeHelper.SafeCopy(encoded, 0, keyBits, 1, encoded.Length);
					certificate.SignedDataValue.SubjectPublicKey.KeyAlgorithm.Algorithm.Id = "1.2.840.10040.4.1";
					certificate.SignedDataValue.SubjectPublicKey.KeyBits.content = keyBits;
					certificate.SignedDataValue.SubjectPublicKey.KeyValue = publicValue;
					certificate.SignedDataValue.SubjectPublicKey.KeyAlgorithm.Parameters = domain;
					certificate.SignedDataValue.SignatureAlgorithm.Algorithm.Id = signatureOid;
				}
			}
			// Extensions are written only when the list has items; otherwise ExtensionsField is
			// left untouched.
			skip = extensions == null || !(extensions.Size() > 0);
			if (!skip)
			{
				certificate.SignedDataValue.ExtensionsField.flagged = true;
				Extensions extensionList = new Extensions();
				int index = 0;
				while (index < extensions.Size())
				{
                    // Each item supplies the extension OID as its name, the encoded body as its
                    // data and criticality as its flag; a critical extension stores the single
                    // byte 0xFF, the DER encoding of TRUE.
                    NamedBinaryValue item = (NamedBinaryValue) extensions.ItemAt(index);
                    String extensionOid = item.GetName();
					Extension extension = new Extension();
					extension.ExtensionId.Id = extensionOid;
					extension.ExtensionBody.content = item.GetData();
					skip = !item.GetFlag();
					if (!skip)
					{
						extension.Critical.flagged = true;
                        byte[] criticalValue = new byte[1];
						criticalValue[0] = 255;
						extension.Critical.content = criticalValue;
					}
					else
					{
						extension.Critical.flagged = false;
					}
					extensionList.AddChild(extension);
					index++;
				}
				certificate.SignedDataValue.ExtensionsField.content = extensionList.GetBytes();
			}
			skip = issuer == null;
			if (!skip)
			{
				// Issuer key type 1 signs with the issuer's RSA key and the hash picked from
				// signatureOid; type 2 signs with the issuer's DSA key.
				skip = !(issuer.GetKeyType() == 1);
				if (!skip)
				{
					certificate.DigestValue.Algorithm.Id = signatureOid;
					RSAParameters issuerRsa = (RSAParameters) KeyFormatUtil.ReadRsaKey(issuer);
					RsaProvider rsa = new RsaProvider();
					rsa.ImportParameters(issuerRsa);
					encoded = rsa.Sign(certificate.SignedDataValue.GetBytes(), KeyFormatUtil.GetHashAlgorithm(signatureOid));
				}
				else
				{
					skip = !(issuer.GetKeyType() == 2);
					if (!skip)
					{
						certificate.DigestValue.Algorithm.Id = signatureOid;
						DSAParameters issuerDsa = (DSAParameters) KeyFormatUtil.ReadDsaKey(issuer);
						DsaProvider dsa = new DsaProvider();
						dsa.ImportKey(issuerDsa);
						// The DSA signature is taken as 40 bytes: the first 20 go into Salt and
						// the next 20 into IterationCount, and that pair is encoded as the
						// signature value; VerifyCertificateSignature joins them back in the same
						// order.
						byte[] signature = dsa.CreateSignature(certificate.SignedDataValue.GetBytes());
						MacSaltIterations signatureValue = new MacSaltIterations();
						signatureValue.Salt.content = BufferUtil.CopyRange(signature, 0, 20);
						signatureValue.IterationCount.content = BufferUtil.CopyRange(signature, 20, 20);
						encoded = signatureValue.GetBytes();
					}
				}
			}
			else
			{
				// Without an issuer the new key signs its own certificate, choosing RSA or DSA the
				// same way as above.
				skip = !keyAlgorithm.Equals("1.2.840.113549.1.1.1");
				if (!skip)
				{
					certificate.DigestValue.Algorithm.Id = signatureOid;
					RsaProvider rsa = new RsaProvider();
					rsa.ImportParameters((RSAParameters) keyParameters);
					encoded = rsa.Sign(certificate.SignedDataValue.GetBytes(), KeyFormatUtil.GetHashAlgorithm(signatureOid));
				}
				else
				{
					skip = !keyAlgorithm.Equals("1.2.840.10040.4.1");
					if (!skip)
					{
						certificate.DigestValue.Algorithm.Id = signatureOid;
						DsaProvider dsa = new DsaProvider();
						dsa.ImportKey((DSAParameters) keyParameters);
						byte[] signature = dsa.CreateSignature(certificate.SignedDataValue.GetBytes());
						MacSaltIterations signatureValue = new MacSaltIterations();
						signatureValue.Salt.content = BufferUtil.CopyRange(signature, 0, 20);
						signatureValue.IterationCount.content = BufferUtil.CopyRange(signature, 20, 20);
						encoded = signatureValue.GetBytes();
					}
				}
			}
            // As with the key bits, the signature gets a leading zero byte before it is stored.
            byte[] signatureBits = new byte[encoded.Length + 1];
			TimeHelper.SafeCopy(encoded, 0, signatureBits, 1, encoded.Length);
			certificate.ContentValue.content = signatureBits;
			return certificate;
		}
		
		/// <summary>
		/// Decodes data as a certificate and checks its signature against the key of the
		/// certificate built from certificateData.
		/// </summary>
		public static bool VerifyCertificateBytes(byte[] data, byte[] certificateData)
		{
			ExtendedCertificateOrCertificate container = new ExtendedCertificateOrCertificate();
			container.DecodeRequired(data);
			return KeyFormatUtil.VerifyCertificateSignature(container.SignedDataOption, new Certificate2(certificateData));
		}
		
		/// <summary>
		/// Checks the signature with certificate's public key: type 1 uses RSA with the hash named
		/// by the signed certificate's own signature algorithm OID, type 2 uses DSA, and any other
		/// key type returns false without checking.
		/// </summary>
		public static bool VerifyCertificateSignature(SignedDataWrapper signed, Certificate2 certificate)
		{
			bool skip = !(certificate.GetKeyType() == 1);
			if (!skip)
			{
				RSAParameters rsaParameters = (RSAParameters) KeyFormatUtil.ReadRsaKey(certificate);
				RsaProvider rsa = new RsaProvider();
				rsa.ImportParameters(rsaParameters);
				return rsa.Verify(signed.SignedDataValue.GetBytes(), KeyFormatUtil.GetHashAlgorithm(signed.DigestValue.Algorithm.Id), signed.ContentValue.content);
			}
			skip = !(certificate.GetKeyType() == 2);
			if (!skip)
			{
				DSAParameters dsaParameters = (DSAParameters) KeyFormatUtil.ReadDsaKey(certificate);
				DsaProvider dsa = new DsaProvider();
				dsa.ImportKey(dsaParameters);
				// Rebuilds the raw DSA signature by joining the two decoded halves in the order
				// CreateCertificate split them.
				MacSaltIterations signatureValue = new MacSaltIterations();
				signatureValue.Decode(signed.ContentValue.content, 1);
				byte[] signature = new byte[signatureValue.Salt.content.Length + signatureValue.IterationCount.content.Length];
				TimeHelper.SafeCopy(signatureValue.Salt.content, 0, signature, 0, signatureValue.Salt.content.Length);
				TimeHelper.SafeCopy(signatureValue.IterationCount.content, 0, signature, signatureValue.Salt.content.Length, signatureValue.IterationCount.content.Length);
				return dsa.VerifySignature(signed.SignedDataValue.GetBytes(), signature);
			}
			return false;
		}
		
		/// <summary>
		/// Maps an RSA signature-algorithm OID to its digest, with both SHA-1 OIDs giving SHA-1.
		/// Any other OID, including the DSA signature OID, throws CryptographicException; the DSA
		/// paths in this class don't call it.
		/// </summary>
		private static HashAlgorithm GetHashAlgorithm(String oid)
		{
			bool other = !oid.Equals("1.2.840.113549.1.1.2");
			if (!other)
			{
				return new Md2Digest();
			}
			other = !oid.Equals("1.2.840.113549.1.1.4");
			if (!other)
			{
				return new Md5Digest();
			}
			other = !oid.Equals("1.2.840.113549.1.1.5") && !oid.Equals("1.3.14.3.2.29");
			if (!other)
			{
				return new Sha1Digest();
			}
			other = !oid.Equals("1.2.840.113549.1.1.11");
			if (!other)
			{
				return new Sha256Digest();
			}
			other = !oid.Equals("1.2.840.113549.1.1.12");
			if (!other)
			{
				return new Sha384Digest();
			}
			other = !oid.Equals("1.2.840.113549.1.1.13");
			if (!other)
			{
				return new Sha512Digest();
			}
			other = !oid.Equals("1.2.840.113549.1.1.14");
			if (!other)
			{
				return new Sha224Digest();
			}
			throw new CryptographicException("Unsupported hash.");
		}
		
		/// <summary>
		/// Turns a loose algorithm name into an RSA signature OID by case-insensitive substring
		/// match, checked in the order MD2, MD5, SHA-1, SHA-256, SHA-384, SHA-512, SHA-224.
		/// "sha256WithRSA" uppercases to contain "SHA256" and gives the .1.11 OID. Null or empty
		/// defaults to SHA-1 with RSA, and an unmatched name, such as a dotted OID, is returned
		/// unchanged.
		/// </summary>
		public static String GetSignatureAlgorithmOid(String name)
		{
			bool present = name != null && name.Length > 0;
			if (!present)
			{
				return "1.2.840.113549.1.1.5";
			}
            String upper = name.ToUpper();
			bool other = upper.IndexOf("MD2") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.2";
			}
			other = upper.IndexOf("MD5") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.4";
			}
			other = upper.IndexOf("SHA1") < 0 && upper.IndexOf("SHA-1") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.5";
			}
			other = upper.IndexOf("SHA256") < 0 && upper.IndexOf("SHA-256") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.11";
			}
			other = upper.IndexOf("SHA384") < 0 && upper.IndexOf("SHA-384") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.12";
			}
			other = upper.IndexOf("SHA512") < 0 && upper.IndexOf("SHA-512") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.13";
			}
			other = upper.IndexOf("SHA224") < 0 && upper.IndexOf("SHA-224") < 0;
			if (!other)
			{
				return "1.2.840.113549.1.1.14";
			}
			return name;
		}
		
		/// <summary>
		/// Encrypts data with a password-based scheme named by OID: suffixes .1 to .6 give key
		/// sizes 128, 40, 192, 128, 128 and 40 bits, and anything else keeps 40. Key and an 8-byte
		/// IV are derived with SHA-1 from password, salt and iteration count; .1 and .2 use RC4, .3
		/// and .4 triple DES, .5 and .6 RC2 with keyBits as its effective size. An unknown OID
		/// returns ChannelState.EmptyBytes, and any failure is rethrown as code 271 with a
		/// wrong-password message.
		/// </summary>
		private static byte[] EncryptWithPassword(byte[] data, String algorithmOid, byte[] salt, int iterations, String password)
		{
            int keyBits = 40;
            PasswordDeriver deriver;
			bool other = !algorithmOid.Equals("1.2.840.113549.1.12.1.1");
			if (!other)
			{
				keyBits = 128;
			}
			else
			{
				other = !algorithmOid.Equals("1.2.840.113549.1.12.1.2");
				if (!other)
				{
					keyBits = 40;
				}
				else
				{
					other = !algorithmOid.Equals("1.2.840.113549.1.12.1.3");
					if (!other)
					{
						keyBits = 192;
					}
					else
					{
						other = !algorithmOid.Equals("1.2.840.113549.1.12.1.4");
						if (!other)
						{
							keyBits = 128;
						}
						else
						{
							other = !algorithmOid.Equals("1.2.840.113549.1.12.1.5");
							if (!other)
							{
								keyBits = 128;
							}
							else
							{
								other = !algorithmOid.Equals("1.2.840.113549.1.12.1.6");
								if (!other)
								{
									keyBits = 40;
								}
							}
						}
					}
				}
			}
			deriver = new PasswordDeriver();
			deriver.SetSalt(salt);
			deriver.SetHashName("SHA1");
			deriver.SetPassword(password);
			try
			{
                byte[] key = deriver.DeriveKey(iterations, keyBits / 8);
                byte[] iv = deriver.DeriveIv(iterations, 8);
				other = !algorithmOid.Equals("1.2.840.113549.1.12.1.1") && !algorithmOid.Equals("1.2.840.113549.1.12.1.2");
				if (!other)
				{
					return Rc4Unsupported.Rc4Encrypt(data, key);
				}
				other = !algorithmOid.Equals("1.2.840.113549.1.12.1.3") && !algorithmOid.Equals("1.2.840.113549.1.12.1.4");
				if (!other)
				{
					return TripleDesEncryptor.Encrypt(data, key, iv);
				}
				other = !algorithmOid.Equals("1.2.840.113549.1.12.1.5") && !algorithmOid.Equals("1.2.840.113549.1.12.1.6");
				if (!other)
				{
					return Rc2Encryptor.EncryptRc2(data, key, iv, keyBits);
				}
				return ChannelState.EmptyBytes;
			}
			catch (System.Exception)
			{
				throw new CodedException(271, "Cannot open certificate store: The specified password is not correct.");
			}
		}
		
		/// <summary>
		/// Adds a leading zero when the first byte's top bit is set, so the value reads as a
		/// positive ASN.1 INTEGER: {0x80, 0x01} becomes {0x00, 0x80, 0x01}, while {0x7F} comes back
		/// as the same array. value must be non-null and non-empty.
		/// </summary>
		private static byte[] PrependZeroByte(byte[] value)
		{
			bool negative = (value[0] & 128) >= 128;
			if (negative)
			{
                byte[] result = new byte[value.Length + 1];
				TimeHelper.SafeCopy(value, 0, result, 1, value.Length);
				return result;
			}
			return value;
		}
		
		/// <summary>
		/// Wraps one encoded certificate in a certificate bag and appends it to contents; attribute
		/// is attached only when non-null, which CreatePkcs12Store uses to tag just the end
		/// certificate.
		/// </summary>
		private static void AddCertificateBag(SafeContentsList contents, SafeBagAttribute attribute, SecretValue certificateValue)
		{
			SecretBagInfo certificateBag = new SecretBagInfo();
			certificateBag.SecretOid.Id = "1.2.840.113549.1.9.22.1";
			certificateBag.SecretValueWrapper.Inner = certificateValue;
			SafeContentsEntry entry = new SafeContentsEntry();
			entry.ContentTypeOid.Id = "1.2.840.113549.1.12.10.1.3";
			entry.ContentValue.Inner = certificateBag;
			bool present = attribute != null;
			if (present)
			{
				entry.BagAttributeSet.AddChild(attribute);
			}
			contents.AddChild(entry);
		}
		
		/// <summary>
		/// Derives a 20-byte MAC key from password and salt with one iteration, then returns the
		/// HMAC-SHA1 of data. Failure is rethrown as code 222, unlike the 271 used for encryption.
		/// </summary>
		private static byte[] ComputeMac(byte[] data, byte[] salt, String password)
		{
            PasswordDeriver deriver = new PasswordDeriver();
			deriver.SetSalt(salt);
			deriver.SetHashName("SHA1");
			deriver.SetPassword(password);
			try
			{
                byte[] macKey = deriver.DeriveMacKey(1, 20);
                HmacSha1 hmac = new HmacSha1(macKey);
				return hmac.ComputeHash(data);
			}
			catch (System.Exception)
			{
				throw new CodedException(222, "The specified password is not correct.");
			}
		}
		
		/// <summary>
		/// Tells whether distinguished-name text contains name. A plain substring match is tried
		/// first; failing that, name is rebuilt with its comma-separated parts in reverse order,
		/// joined by ", ", and searched again. Spaces at the start of each part are dropped and
		/// commas inside quotes are kept.
		/// </summary>
		public static bool ContainsDnComponent(String name, String text)
		{
			bool missing = text.IndexOf(name) < 0;
			if (!missing)
			{
				return true;
			}
			TextBuffer2 normalized = new TextBuffer2();
			int position = 0;
			bool inQuotes = false;
			int index = 0;
			while (index < name.Length)
			{
				char c = name[index];
				// Trace for 'CN=a,O=b': characters are inserted at position, building 'CN=a'; the
				// comma resets position and puts ', ' in front, giving ', CN=a'; then 'O=b' is
				// inserted at the front, giving 'O=b, CN=a'.
				bool keep = position != 0 || !(c == ' ');
				if (keep)
				{
					keep = inQuotes || !(c == ',');
					if (!keep)
					{
						position = 0;
					    normalized.InsertText(0, ", ");
					}
					else
					{
						if (c == '"')
						{
							inQuotes = !inQuotes;
						}
						normalized.InsertChars(position, new char[]{c});
						position++;
					}
				}
				index++;
			}
			return text.IndexOf(normalized.ToText()) >= 0;
		}
		
		/// <summary>
		/// Fixed OID-to-name table written as a chain of exact comparisons; the first match wins
		/// and an unknown OID is returned unchanged.
		/// </summary>
		public static String GetOidFriendlyName(String oid)
		{
			bool other = !oid.Equals("1.2.840.113549");
			if (!other)
			{
				return "RSA";
			}
			other = !oid.Equals("1.2.840.113549.1");
			if (!other)
			{
				return "PKCS";
			}
			other = !oid.Equals("1.2.840.113549.2");
			if (!other)
			{
				return "RSA_HASH";
			}
			other = !oid.Equals("1.2.840.113549.3");
			if (!other)
			{
				return "RSA_ENCRYPT";
			}
			other = !oid.Equals("1.2.840.113549.1.1");
			if (!other)
			{
				return "PKCS_1";
			}
			other = !oid.Equals("1.2.840.113549.1.2");
			if (!other)
			{
				return "PKCS_2";
			}
			other = !oid.Equals("1.2.840.113549.1.3");
			if (!other)
			{
				return "PKCS_3";
			}
			other = !oid.Equals("1.2.840.113549.1.4");
			if (!other)
			{
				return "PKCS_4";
			}
			other = !oid.Equals("1.2.840.113549.1.5");
			if (!other)
			{
				return "PKCS_5";
			}
			other = !oid.Equals("1.2.840.113549.1.6");
			if (!other)
			{
				return "PKCS_6";
			}
			other = !oid.Equals("1.2.840.113549.1.7");
			if (!other)
			{
				return "PKCS_7";
			}
			other = !oid.Equals("1.2.840.113549.1.8");
			if (!other)
			{
				return "PKCS_8";
			}
			other = !oid.Equals("1.2.840.113549.1.9");
			if (!other)
			{
				return "PKCS_9";
			}
			other = !oid.Equals("1.2.840.113549.1.10");
			if (!other)
			{
				return "PKCS_10";
			}
			other = !oid.Equals("1.2.840.113549.1.12");
			if (!other)
			{
				return "PKCS_12";
			}
			other = !oid.Equals("1.2.840.113549.1.1.2");
			if (!other)
			{
				return "RSA_MD2";
			}
			other = !oid.Equals("1.2.840.113549.1.1.3");
			if (!other)
			{
				return "RSA_MD4";
			}
			other = !oid.Equals("1.2.840.113549.1.1.4");
			if (!other)
			{
				return "RSA_MD5";
			}
			other = !oid.Equals("1.2.840.113549.1.1.1");
			if (!other)
			{
				return "RSA_RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.1.5");
			if (!other)
			{
				return "RSA_SHA1RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.1.6");
			if (!other)
			{
				return "RSA_SETOAEP_RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.1.11");
			if (!other)
			{
				return "RSA_SHA256RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.1.12");
			if (!other)
			{
				return "RSA_SHA384RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.1.13");
			if (!other)
			{
				return "RSA_SHA512RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.1.14");
			if (!other)
			{
				return "RSA_SHA224RSA";
			}
			other = !oid.Equals("1.2.840.113549.1.3.1");
			if (!other)
			{
				return "RSA_DH";
			}
			other = !oid.Equals("1.2.840.113549.1.7.1");
			if (!other)
			{
				return "RSA_data";
			}
			other = !oid.Equals("1.2.840.113549.1.7.2");
			if (!other)
			{
				return "RSA_signedData";
			}
			other = !oid.Equals("1.2.840.113549.1.7.3");
			if (!other)
			{
				return "RSA_envelopedData";
			}
			other = !oid.Equals("1.2.840.113549.1.7.4");
			if (!other)
			{
				return "RSA_signEnvData";
			}
			other = !oid.Equals("1.2.840.113549.1.7.5");
			if (!other)
			{
				return "RSA_digestedData";
			}
			other = !oid.Equals("1.2.840.113549.1.7.6");
			if (!other)
			{
				return "RSA_encryptedData";
			}
			other = !oid.Equals("1.2.840.113549.1.9.1");
			if (!other)
			{
				return "RSA_emailAddr";
			}
			other = !oid.Equals("1.2.840.113549.1.9.2");
			if (!other)
			{
				return "RSA_unstructName";
			}
			other = !oid.Equals("1.2.840.113549.1.9.3");
			if (!other)
			{
				return "RSA_contentType";
			}
			other = !oid.Equals("1.2.840.113549.1.9.4");
			if (!other)
			{
				return "RSA_messageDigest";
			}
			other = !oid.Equals("1.2.840.113549.1.9.5");
			if (!other)
			{
				return "RSA_signingTime";
			}
			other = !oid.Equals("1.2.840.113549.1.9.6");
			if (!other)
			{
				return "RSA_counterSign";
			}
			other = !oid.Equals("1.2.840.113549.1.9.7");
			if (!other)
			{
				return "RSA_challengePwd";
			}
			other = !oid.Equals("1.2.840.113549.1.9.8");
			if (!other)
			{
				return "RSA_unstructAddr";
			}
			other = !oid.Equals("1.2.840.113549.1.9.9");
			if (!other)
			{
				return "RSA_extCertAttrs";
			}
			other = !oid.Equals("1.2.840.113549.1.9.15");
			if (!other)
			{
				return "RSA_SMIMECapabilities";
			}
			other = !oid.Equals("1.2.840.113549.1.9.15.1");
			if (!other)
			{
				return "RSA_preferSignedData";
			}
			other = !oid.Equals("1.2.840.113549.3.2");
			if (!other)
			{
				return "RSA_RC2CBC";
			}
			other = !oid.Equals("1.2.840.113549.3.4");
			if (!other)
			{
				return "RSA_RC4";
			}
			other = !oid.Equals("1.2.840.113549.3.7");
			if (!other)
			{
				return "RSA_DES_EDE3_CBC";
			}
			other = !oid.Equals("1.2.840.113549.3.9");
			if (!other)
			{
				return "RSA_RC5_CBCPad";
			}
			other = !oid.Equals("1.2.840.10046");
			if (!other)
			{
				return "ANSI_x942";
			}
			other = !oid.Equals("1.2.840.10046.2.1");
			if (!other)
			{
				return "ANSI_x942_DH";
			}
			other = !oid.Equals("1.2.840.10040");
			if (!other)
			{
				return "X957";
			}
			// "X957_DSA" returned here is the same text CreatePkcs12Store compares key algorithms
			// against.
			other = !oid.Equals("1.2.840.10040.4.1");
			if (!other)
			{
				return "X957_DSA";
			}
			other = !oid.Equals("1.2.840.10040.4.3");
			if (!other)
			{
				return "DATA_STRUCTURE";
			}
			other = !oid.Equals("2.5");
			if (!other)
			{
				return "DS";
			}
			other = !oid.Equals("2.5.8");
			if (!other)
			{
				return "DSALG";
			}
			other = !oid.Equals("2.5.8.1");
			if (!other)
			{
				return "DSALG_CRPT";
			}
			other = !oid.Equals("2.5.8.2");
			if (!other)
			{
				return "DSALG_HASH";
			}
			other = !oid.Equals("2.5.8.3");
			if (!other)
			{
				return "DSALG_SIGN";
			}
			other = !oid.Equals("2.5.8.1.1");
			if (!other)
			{
				return "DSALG_RSA";
			}
			other = !oid.Equals("1.3.14");
			if (!other)
			{
				return "OIW";
			}
			other = !oid.Equals("1.3.14.3.2");
			if (!other)
			{
				return "OIWSEC";
			}
			other = !oid.Equals("1.3.14.3.2.2");
			if (!other)
			{
				return "OIWSEC_md4RSA";
			}
			other = !oid.Equals("1.3.14.3.2.3");
			if (!other)
			{
				return "OIWSEC_md5RSA";
			}
			other = !oid.Equals("1.3.14.3.2.4");
			if (!other)
			{
				return "OIWSEC_md4RSA2";
			}
			other = !oid.Equals("1.3.14.3.2.6");
			if (!other)
			{
				return "OIWSEC_desECB";
			}
			other = !oid.Equals("1.3.14.3.2.7");
			if (!other)
			{
				return "OIWSEC_desCBC";
			}
			other = !oid.Equals("1.3.14.3.2.8");
			if (!other)
			{
				return "OIWSEC_desOFB";
			}
			other = !oid.Equals("1.3.14.3.2.9");
			if (!other)
			{
				return "OIWSEC_desCFB";
			}
			other = !oid.Equals("1.3.14.3.2.10");
			if (!other)
			{
				return "OIWSEC_desMAC";
			}
			other = !oid.Equals("1.3.14.3.2.11");
			if (!other)
			{
				return "OIWSEC_rsaSign";
			}
			other = !oid.Equals("1.3.14.3.2.12");
			if (!other)
			{
				return "OIWSEC_dsa";
			}
			other = !oid.Equals("1.3.14.3.2.13");
			if (!other)
			{
				return "OIWSEC_shaDSA";
			}
			other = !oid.Equals("1.3.14.3.2.14");
			if (!other)
			{
				return "OIWSEC_mdc2RSA";
			}
			other = !oid.Equals("1.3.14.3.2.15");
			if (!other)
			{
				return "OIWSEC_shaRSA";
			}
			other = !oid.Equals("1.3.14.3.2.16");
			if (!other)
			{
				return "OIWSEC_dhCommMod";
			}
			other = !oid.Equals("1.3.14.3.2.17");
			if (!other)
			{
				return "OIWSEC_desEDE";
			}
			other = !oid.Equals("1.3.14.3.2.18");
			if (!other)
			{
				return "OIWSEC_sha";
			}
			other = !oid.Equals("1.3.14.3.2.19");
			if (!other)
			{
				return "OIWSEC_mdc2";
			}
			other = !oid.Equals("1.3.14.3.2.20");
			if (!other)
			{
				return "OIWSEC_dsaComm";
			}
			other = !oid.Equals("1.3.14.3.2.21");
			if (!other)
			{
				return "OIWSEC_dsaCommSHA";
			}
			other = !oid.Equals("1.3.14.3.2.22");
			if (!other)
			{
				return "OIWSEC_rsaXchg";
			}
			other = !oid.Equals("1.3.14.3.2.23");
			if (!other)
			{
				return "OIWSEC_keyHashSeal";
			}
			other = !oid.Equals("1.3.14.3.2.24");
			if (!other)
			{
				return "OIWSEC_md2RSASign";
			}
			other = !oid.Equals("1.3.14.3.2.25");
			if (!other)
			{
				return "OIWSEC_md5RSASign";
			}
			// This is the digest OID CreatePkcs12Store writes into the MAC data.
			other = !oid.Equals("1.3.14.3.2.26");
			if (!other)
			{
				return "OIWSEC_sha1";
			}
			other = !oid.Equals("1.3.14.3.2.27");
			if (!other)
			{
				return "OIWSEC_dsaSHA1";
			}
			other = !oid.Equals("1.3.14.3.2.28");
			if (!other)
			{
				return "OIWSEC_dsaCommSHA1";
			}
			// GetHashAlgorithm also accepts this OID as SHA-1.
			other = !oid.Equals("1.3.14.3.2.29");
			if (!other)
			{
				return "OIWSEC_sha1RSASign";
			}
			other = !oid.Equals("1.3.14.7.2");
			if (!other)
			{
				return "OIWDIR";
			}
			other = !oid.Equals("1.3.14.7.2.1");
			if (!other)
			{
				return "OIWDIR_CRPT";
			}
			other = !oid.Equals("1.3.14.7.2.2");
			if (!other)
			{
				return "OIWDIR_HASH";
			}
			other = !oid.Equals("1.3.14.7.2.3");
			if (!other)
			{
				return "OIWDIR_SIGN";
			}
			other = !oid.Equals("1.3.14.7.2.2.1");
			if (!other)
			{
				return "OIWDIR_md2";
			}
			other = !oid.Equals("1.3.14.7.2.3.1");
			if (!other)
			{
				return "OIWDIR_md2RSA";
			}
			other = !oid.Equals("2.16.840.1.101.2.1");
			if (!other)
			{
				return "INFOSEC";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.1");
			if (!other)
			{
				return "INFOSEC_sdnsSignature";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.2");
			if (!other)
			{
				return "INFOSEC_mosaicSignature";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.3");
			if (!other)
			{
				return "INFOSEC_sdnsConfidentiality";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.4");
			if (!other)
			{
				return "INFOSEC_mosaicConfidentiality";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.5");
			if (!other)
			{
				return "INFOSEC_sdnsIntegrity";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.6");
			if (!other)
			{
				return "INFOSEC_mosaicIntegrity";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.7");
			if (!other)
			{
				return "INFOSEC_sdnsTokenProtection";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.8");
			if (!other)
			{
				return "INFOSEC_mosaicTokenProtection";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.9");
			if (!other)
			{
				return "INFOSEC_sdnsKeyManagement";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.10");
			if (!other)
			{
				return "INFOSEC_mosaicKeyManagement";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.11");
			if (!other)
			{
				return "INFOSEC_sdnsKMandSig";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.12");
			if (!other)
			{
				return "INFOSEC_mosaicKMandSig";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.13");
			if (!other)
			{
				return "INFOSEC_SuiteASignature";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.14");
			if (!other)
			{
				return "INFOSEC_SuiteAConfidentiality";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.15");
			if (!other)
			{
				return "INFOSEC_SuiteAIntegrity";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.16");
			if (!other)
			{
				return "INFOSEC_SuiteATokenProtection";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.17");
			if (!other)
			{
				return "INFOSEC_SuiteAKeyManagement";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.18");
			if (!other)
			{
				return "INFOSEC_SuiteAKMandSig";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.19");
			if (!other)
			{
				return "INFOSEC_mosaicUpdatedSig";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.20");
			if (!other)
			{
				return "INFOSEC_mosaicKMandUpdSig";
			}
			other = !oid.Equals("2.16.840.1.101.2.1.1.21");
			if (!other)
			{
				return "INFOSEC_mosaicUpdatedInteg";
			}
			return oid;
		}
		
		/// <summary>
		/// Parses text like 'dns:host,email:user' into GeneralNames. Each comma-separated entry
		/// needs a colon after at least one character or the whole call throws; the type before the
		/// colon is lowercased and matched by prefix, so 'DNSName' counts as dns. email, uri, dns,
		/// rid and ip are accepted, while dirname, othername and every other type throw 'not
		/// supported'.
		/// </summary>
		public static GeneralNames ParseSubjectAltNames(String text)
		{
			GeneralNames names = new GeneralNames();
			String[] entries = BufferUtil.Split(text, ",");
			int index = 0;
			while (index < entries.Length)
			{
				String entry = entries[index];
				int colon = entry.IndexOf(':');
				// A colon at index 0 means an empty type and -1 means no colon; both are rejected.
				bool invalid = colon <= 0 || colon >= entry.Length;
				if (invalid)
				{
					throw new CodedException("Bad format in SubjectAltNames");
				}
                String type = BufferUtil.Substring(entry, 0, colon).ToLower();
                String value = BufferUtil.SubstringFrom(entry, colon + 1);
				int tagNumber = 0;
                GeneralName name = new GeneralName();
				// The value keeps all text after the first colon, so later colons, as in a URI,
				// stay in the value.
				name.Value = value;
				Asn1Object node = name;
				bool other = !type.StartsWith("email");
				if (!other)
				{
					tagNumber = 1;
				}
				else
				{
					other = !type.StartsWith("uri");
					if (!other)
					{
						tagNumber = 6;
					}
					else
					{
						other = !type.StartsWith("dns");
						if (!other)
						{
							tagNumber = 2;
						}
						else
						{
							other = !type.StartsWith("rid");
							if (!other)
							{
								tagNumber = 8;
							}
							else
							{
								other = !type.StartsWith("ip");
								if (!other)
								{
									tagNumber = 7;
								}
								else
								{
									other = !type.StartsWith("dirname");
									if (!other)
									{
										throw new CodedException(type + " not supported.");
									}
									other = !type.StartsWith("othername");
									if (!other)
									{
										throw new CodedException(type + " not supported.");
									}
									throw new CodedException(type + " not supported.");
								}
							}
						}
					}
				}
				// OR-ing 128 sets the context-specific class bit, so dns (2) is stored with tag
				// 130 and email (1) with 129.
				node.SetTag(tagNumber | 128);
				names.AddChild(node);
				index++;
			}
			return names;
		}
		
		/// <summary>
		/// Reverse of ParseSubjectAltNames: decodes the bytes and writes 'type:value' pairs joined
		/// by commas, skipping names whose Value is null. dirname (tag 4) can be written here
		/// although ParseSubjectAltNames rejects it, and any tag outside the listed cases throws.
		/// </summary>
		public static String FormatSubjectAltNames(byte[] data)
		{
            GeneralNames names = new GeneralNames();
            names.DecodeRequired(data);
            String result = "";
			int index = 0;
			while (index < names.ChildCount())
			{
                GeneralName name = (GeneralName) names.GetChild(index);
                bool present = name.Value != null;
				if (present)
				{
					// The comma goes in before every written name except the first, so skipped
					// names never leave stray commas.
					present = result.Length > 0;
					if (present)
					{
						result += ",";
					}
					switch (name.TagNumber)
					{
						case 1:
						{
							result += "email:";
							break;
						}
						case 2:
						{
							result += "dns:";
							break;
						}
						case 4:
						{
							result += "dirname:";
							break;
						}
						case 6:
						{
							result += "uri:";
							break;
						}
						case 7:
						{
							result += "ip:";
							break;
						}
						case 8:
						{
							result += "rid:";
							break;
						}
						default:
						{
							throw new CodedException("SubjectAltName type is not supported.");
						}
					}
					result += name.Value;
				}
				index++;
			}
			return result;
		}
    }
}
