/*
 * Holds certificate-management settings on top of ChannelState and runs store listing, store
 * export and chain verification with them. Settings arrive through ResolveField, which maps named
 * parameters onto fields or onto the current certificate. Each operation replaces the shared
 * output writer, sends every line through AppendLine or a Write method, and returns what was
 * written during that call. Those write methods also raise the matching event on the owner when
 * the owner implements IOutputEvents. ResetDefaults runs from the constructor and from
 * Reinitialize.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using nsoftware.Sys.Internal.Public;
namespace PaymentGateway
{
	internal sealed class CertificateStoreSettings : ChannelState
	{
		/// <summary>
		/// Kept in a field so the same delegate instance is handed to each native store
		/// enumeration.
		/// </summary>
		private WinSSL.StoreEnumCallbackDelegate storeEnumCallback;
		private Certificate2 certificate = new Certificate2();
		private ObjectList extensions = new ObjectList();
		private int certKeyLength = 1024;
		private int importCertAction = 3;
		/// <summary>
		/// The constructor calls ResetDefaults, so this 0 and the 0 for publicExponent are replaced
		/// at once by 1 and 65537.
		/// </summary>
		private int keyType = 0;
		private int publicExponent = 0;
		private int storeType = 0;
		private int validityDays = 365;
		private string certComment = "";
		private string requestSubject = "";
		private string encodedPassword = "";
		private string signatureAlgorithm = "SHA1";
		private string storeName = "";
		private string requestIssuer = "";
		private string keyContainer = "";
		private string cryptoProvider = "Microsoft Base Cryptographic Provider v1.0";
		private bool replaceKey = false;
		/// <summary>
		/// Same starting value that ResetDefaults restores.
		/// </summary>
		private byte[] storeData = BufferUtil.ToBytes("MY");
		/// <summary>
		/// One empty entry, so a query before any write joins to the empty string.
		/// </summary>
		private string[] outputFormats = {""};
		private System.IO.StringWriter output = null;
		private IOutputEvents events = null;
		private string requestSubjectAltNames = "";
		/// <summary>
		/// An owner that does not implement IOutputEvents leaves events null, and output then goes
		/// only to the writer.
		/// </summary>
		internal CertificateStoreSettings(object owner, object settings) : base(settings)
		{
			if (owner is IOutputEvents)
			{
				events = (IOutputEvents) owner;
			}
			this.storeEnumCallback = new WinSSL.StoreEnumCallbackDelegate(this.OnStoreEnumerated);
			this.ResetDefaults();
		}
		/// <summary>
		/// Passing null clears the certificate but keeps the previous extensions list.
		/// </summary>
		internal void SetCertificate(Certificate2 value)
		{
			certificate = value;
			if (value != null)
			{
				extensions = value.GetExtensions();
			}
		}
		internal void SetStoreType(int value)
		{
			storeType = value;
		}
		internal int GetStoreType()
		{
			return storeType;
		}
		/// <summary>
		/// A null array fails on value.Length before any copy is made.
		/// </summary>
		internal void SetStoreData(byte[] value)
		{
			SetStoreDataRange(value, 0, value.Length);
		}
		internal void SetStoreDataRange(byte[] value, int offset, int length)
		{
			storeData = BufferUtil.CopyRange(value, offset, length);
		}
		internal byte[] GetStoreBytes()
		{
			return storeData;
		}
		internal void SetStoreName(string value)
		{
			storeName = value;
		}
		internal string GetStoreName()
		{
			return storeName;
		}
		internal int GetValidityDays()
		{
			return validityDays;
		}
		internal void SetValidityDays(int value)
		{
			validityDays = value;
		}
		internal int GetCertKeyLength()
		{
			return certKeyLength;
		}
		internal void SetCertKeyLength(int value)
		{
			certKeyLength = value;
		}
		internal int GetKeyType()
		{
			return keyType;
		}
		/// <summary>
		/// Only 1 and 2 pass, so 0 is reachable only through the field initializer; for example 3
		/// throws code 202.
		/// </summary>
		internal void SetKeyType(int value)
		{
			if (!(value == 2 || value == 1))
			{
				throw new CodedException(202, "KeyType must be either 1 or 2.");
			}
			keyType = value;
		}
		internal string GetCryptoProvider()
		{
			return cryptoProvider;
		}
		internal void SetCryptoProvider(string value)
		{
			cryptoProvider = value;
		}
		/// <summary>
		/// Null is treated as empty before EncodeText is applied with 8.
		/// </summary>
		internal void SetEncodedPassword(string value)
		{
			if (value == null)
			{
				value = "";
			}
			encodedPassword = BufferUtil.EncodeText(8, value);
		}
		internal void SetSignatureAlgorithm(string value)
		{
			// Null is stored as the empty string, so queries never return null.
			signatureAlgorithm = (value != null) ? value : "";
		}
		internal string GetSignatureAlgorithm()
		{
			return signatureAlgorithm;
		}
		/// <summary>
		/// Each branch reads when parameter.IsQuery() is true and writes otherwise. A write falls through
		/// and returns the empty string. Read-only names that are not being read drop to the final
		/// else and reach the base class.
		/// </summary>
		protected internal override string ResolveField(IParameterSource parameter)
		{
			if (parameter.HasName("CertValidityTime"))
			{
				if (parameter.IsQuery())
				{
					return "" + GetValidityDays();
				}
				SetValidityDays(parameter.GetInt());
			}
			else if (parameter.HasName("CertKeyLength"))
			{
				if (parameter.IsQuery())
				{
					return "" + GetCertKeyLength();
				}
				this.SetCertKeyLength(parameter.GetInt());
			}
			else if (parameter.HasName("CSP"))
			{
				if (parameter.IsQuery())
				{
					return this.GetCryptoProvider();
				}
				this.SetCryptoProvider(parameter.GetValue());
			}
			else if (parameter.HasName("CertKeyType"))
			{
				if (parameter.IsQuery())
				{
					return "" + this.GetKeyType();
				}
				SetKeyType(parameter.GetInt());
			}
			else if (parameter.HasName("CertFriendlyName"))
			{
				// A write is ignored, and a query with no certificate falls through to the final
				// empty return. The query returns the certificate's issuer.
				if (parameter.IsQuery() && certificate != null)
				{
					return certificate.GetIssuer();
				}
			}
			else if (parameter.HasName("CertificateOutputFormat"))
			{
				if (parameter.IsQuery())
				{
					return BufferUtil.Join(this.outputFormats, "|");
				}
				// A value such as "A|B" becomes two entries, and a query joins them back with "|".
				this.outputFormats = BufferUtil.Split(parameter.GetValue(), "|", true);
			}
			else if (parameter.HasName("CertComment"))
			{
				if (parameter.IsQuery())
				{
					return certComment;
				}
				certComment = parameter.GetValue();
			}
			else if (parameter.HasName("ImportCertAction"))
			{
				if (parameter.IsQuery())
				{
					return "" + importCertAction;
				}
				importCertAction = parameter.GetInt();
			}
			else if (parameter.HasName("CertSignatureAlgorithm"))
			{
				if (parameter.IsQuery())
				{
					return GetSignatureAlgorithm();
				}
				SetSignatureAlgorithm(parameter.GetValue());
			}
			else if (parameter.HasName("ReplaceKey"))
			{
				if (parameter.IsQuery())
				{
					// Concatenation gives "True" or "False".
					return "" + replaceKey;
				}
				replaceKey = parameter.GetBool();
			}
			else if (parameter.HasName("KeyFormat"))
			{
				if (parameter.IsQuery())
				{
					return "" + KeyFormatUtil.OptionFlags;
				}
				KeyFormatUtil.OptionFlags = parameter.GetInt();
			}
			else if (parameter.HasName("RequestSubjectAltNames"))
			{
				if (parameter.IsQuery())
				{
					return requestSubjectAltNames;
				}
				requestSubjectAltNames = parameter.GetValue();
			}
			else if (parameter.HasName("CertUsageFlags"))
			{
				if (parameter.IsQuery())
				{
					// With no certificate a query gives "0" and a write is silently skipped.
					return certificate == null ? "0" : "" + certificate.GetKeyUsageFlags();
				}
				if (certificate != null)
				{
					// The previous editable state is restored in finally, so the certificate keeps
					// it even when the setter throws.
					bool editable = certificate.IsEditable();
					try
					{
						certificate.SetEditable(true);
						certificate.SetKeyUsageFlags(parameter.GetInt());
					}
					finally
					{
						certificate.SetEditable(editable);
					}
				}
			}
			else if (parameter.HasName("CertUsage"))
			{
				if (parameter.IsQuery())
				{
					return certificate == null ? "" : certificate.GetKeyUsageNames();
				}
				if (certificate != null)
				{
					bool editable = certificate.IsEditable();
					try
					{
						certificate.SetEditable(true);
						certificate.SetKeyUsageNames(parameter.GetValue());
					}
					finally
					{
						certificate.SetEditable(editable);
					}
				}
			}
			else if (parameter.HasName("SubjectAltNames"))
			{
				if (parameter.IsQuery())
				{
					return certificate == null ? "" : certificate.GetSubjectAltNameText();
				}
				if (certificate != null)
				{
					bool editable = certificate.IsEditable();
					try
					{
						certificate.SetEditable(true);
						certificate.SetSubjectAltNames(parameter.GetValue());
					}
					finally
					{
						certificate.SetEditable(editable);
					}
				}
			}
			else if (parameter.HasName("CertThumbprintSHA256") && parameter.IsQuery())
			{
				return certificate == null ? "" : certificate.GetProviderName();
			}
			else if (parameter.HasName("CertIsGenerated") && parameter.IsQuery())
			{
				// "True" only when a certificate is set and HasAnyPrivateKey reports a key;
				// otherwise "False".
				return "" + (certificate != null && certificate.HasAnyPrivateKey());
			}
			else
			{
				return base.ResolveField(parameter);
			}
			return "";
		}
		internal void Reinitialize()
		{
			this.ResetDefaults();
		}
		private void ResetDefaults()
		{
			keyContainer = "";
			publicExponent = 65537;
			keyType = 1;
			SetCertificate(null);
			storeType = 0;
			storeData = BufferUtil.ToBytes("MY");
			storeName = "";
			requestIssuer = "";
			this.requestSubject = "";
			// Seeded from the current tick count, so each reset gives a different encoded
			// password.
			SetEncodedPassword("" + System.DateTime.Now.Ticks);
		}
		internal string ListCurrentUserStores()
		{
			// A fresh writer per call, so the result holds only this enumeration.
			output = new System.IO.StringWriter();
			if (ChannelState.UseNativeStore)
			{
				if (!(WinSSL.CertEnumSystemStore(65536, System.IntPtr.Zero, System.IntPtr.Zero, this.storeEnumCallback)))
				{
					// A pending error gets its chance to be raised before the generic code 279 is
					// thrown.
					this.ThrowPendingError();
					string formatErrorString = string.Format("Error enumerating certificate stores: {0}", NSSystem.FormatLastError());
					throw new CodedException(279, formatErrorString);
				}
			}
			else
			{
				this.ListRegistryStores(Microsoft.Win32.Registry.CurrentUser);
			}
			return output.ToString();
		}
		internal string ListLocalMachineStores()
		{
			output = new System.IO.StringWriter();
			if (ChannelState.UseNativeStore)
			{
				if (!(WinSSL.CertEnumSystemStore(131072, System.IntPtr.Zero, System.IntPtr.Zero, this.storeEnumCallback)))
				{
					this.ThrowPendingError();
					string formatErrorString = string.Format("Error enumerating certificate stores: {0}", NSSystem.FormatLastError());
					throw new CodedException(279, formatErrorString);
				}
			}
			else
			{
				this.ListRegistryStores(Microsoft.Win32.Registry.LocalMachine);
			}
			return output.ToString();
		}
		/// <summary>
		/// A missing SystemCertificates key returns without writing, so the caller gets an empty
		/// string.
		/// </summary>
		private void ListRegistryStores(Microsoft.Win32.RegistryKey root)
		{
			Microsoft.Win32.RegistryKey certificatesKey = root.OpenSubKey("Software\\Microsoft\\SystemCertificates");
			if (certificatesKey == null)
			{
				return;
			}
			string[] subKeyNames = certificatesKey.GetSubKeyNames();
			for (int index = 0; index < subKeyNames.Length; index++)
			{
				// A null subkey name is written as an empty line.
				string name = BufferUtil.NullToEmpty(subKeyNames[index]);
				AppendLine(name);
			}
		}
		internal string ExportStoreContents()
		{
			output = new System.IO.StringWriter();
			IClientSession provider = CreateStoreProvider();
			try
			{
				provider.SetHandler(this);
			}
			finally
			{
				// Commit runs in finally, so the provider is committed even when SetHandler
				// throws.
				provider.Commit();
			}
			return output.ToString();
		}
		private IClientSession CreateStoreProvider()
		{
			// The order of checks matters. Types 11 and 12 always use the PKCS provider. On the UseNativeStore
			// path every other type uses the Windows provider. Otherwise 0 and 1 select PEM, 6 and
			// above select SSH, 2 and 3 select Java, and only the remaining values throw code 271.
			IClientSession provider = null;
			if (storeType == 11 || storeType == 12)
			{
				provider = new PkcsStoreProvider();
			}
			else if (ChannelState.UseNativeStore)
			{
				provider = new WindowsStoreProvider();
			}
			else if (storeType == 0 || storeType == 1)
			{
				provider = new PemStoreProvider();
			}
			else if (storeType >= 6)
			{
				provider = new SshCertificateStore();
			}
			else if (storeType == 3 || storeType == 2)
			{
				provider = new JavaStoreProvider();
			}
			else
			{
				throw new CodedException(271, "Store type not supported.");
			}
			// The chosen provider gets the current store type, data and name before it is
			// returned.
			provider.Write(storeType, storeData, storeName);
			return provider;
		}
		internal string VerifyCertificateChain()
		{
			// Code 272 is thrown before the writer is replaced, so earlier output is untouched.
			if (certificate == null)
			{
				string message = "A certificate must be specified prior to this operation.";
				throw new CodedException(272, message);
			}
			output = new System.IO.StringWriter();
			int errorStatus = 0;
			int infoStatus= 0;
			Certificate2[] certs = certificate.GetChain();
			if (ChannelState.UseNativeStore)
			{
				IntPtr chain = IntPtr.Zero, cert = certificate.GetHandle();
				// A zero handle skips the native check and leaves both statuses at 0.
				if (cert != IntPtr.Zero)
				{
					try
					{
						chain = CertMgrLib.GetChainContext(cert);
						CERT_TRUST_STATUS status = CertMgrLib.GetTrustStatus(chain);
						errorStatus = status.dwErrorStatus;
						infoStatus = status.dwInfoStatus;
					}
					catch (NSSystemException ne)
					{
						// Native failures are rethrown with code 274.
						throw new CodedException((Exception) ne, 274, ne.Message);
					}
					finally
					{
						if (chain != IntPtr.Zero)
						{
							// The chain context is freed in finally whether the status read worked
							// or not.
							WinSSL.CertFreeCertificateChain(chain);
						}
					}
				}
			}
			else
			{
				// Starts at 32 and becomes 0 only after a successful check below.
				errorStatus = 32;
				if (ChannelState.IsMacOS && CFLib.IsCFAvailable())
				{
					// validate all certs in the certs array
					byte[][] rawCerts = new byte[certs.Length][];
					for (int i=0; i < certs.Length; i++)
					{
						rawCerts[i] = certs[i].GetNativeBytes();
					}
					int status = CFLib.ClientTrustEvaluate(rawCerts);
					// A result of 1 or 4 counts as success and becomes 0; any other value, such as
					// 5, is kept as the error status.
					errorStatus = (status == 1 || status == 4) ? 0 : status;
				}
				else
				{
					// validate the trust of the parent (root) cert
					Certificate2 rootCert = certs[certs.Length - 1];
					// The last chain element is looked up in "Root" and then "CA", first by
					// identifier with an exact byte match, then by thumbprint through
					// VerifyCertificateBytes. The first match sets 0 and stops the loop.
					PemStoreProvider store = new PemStoreProvider();
					string[] storeNames = {"Root", "CA"};
					for (int i=0; i < 2; ++i)
					{
						store.Write(0, BufferUtil.ToBytes(storeNames[i]), String.Empty);
						try
						{
							CertificateInfo prevCert = store.OpenText(rootCert.GetIdentifier(), ChannelState.EmptyBytes);
							if (prevCert != null &&
								!String.IsNullOrEmpty(prevCert.GetSubject()) &&
								ByteArrayBuilder.ArrayEquals(rootCert.GetNativeBytes(), prevCert.GetEncoded()))
							{
								errorStatus = 0;
								break;
							}
							CertificateInfo nextCert = store.OpenText(rootCert.GetThumbprint(), ChannelState.EmptyBytes);
							if (nextCert != null &&
								!String.IsNullOrEmpty(nextCert.GetSubject()) &&
								KeyFormatUtil.VerifyCertificateBytes(rootCert.GetNativeBytes(), nextCert.GetEncoded()))
							{
								errorStatus = 0;
								break;
							}
						}
						catch
						{
						}
						finally
						{
							// Lookup exceptions are swallowed and the store is committed each
							// pass, so a failure in "Root" still lets "CA" be tried.
							store.Commit();
						}
					}
				}
			}
			// output details of all certs in the chain
			foreach (Certificate2 c in certs)
			{
				// Every chain element gets the same two statuses, written as identifier,
				// thumbprint and signature algorithm.
				WriteChainInfo(c.GetCertificateData(), c.GetIdentifier(), c.GetThumbprint(), c.GetSignatureAlgorithm(), errorStatus, infoStatus);
			}
			return output.ToString();
		}
		/// <summary>
		/// Called once per store found by CertEnumSystemStore, with the name as a Unicode string
		/// pointer.
		/// </summary>
		private bool OnStoreEnumerated(IntPtr storeName, uint flags, IntPtr storeInfo, IntPtr reserved, IntPtr arg)
		{
			AppendLine(Marshal.PtrToStringUni(storeName));
			// Returning false stops enumeration once base.currentError is set.
			return base.currentError == null;
		}
		/// <summary>
		/// The event fires before the line is written. Statuses are in hex, so 32 is written as
		/// "20".
		/// </summary>
		internal void WriteChainInfo(byte[] certData, string subject, string issuer, string validTo, int errorStatus, int infoStatus)
		{
			if (events != null)
			{
				events.OnOutputBlock(certData, subject, issuer, validTo, errorStatus, infoStatus);
			}
			output.WriteLine("{0}\t{1}\t{2}\t{3:x}\t{4:x}", subject, issuer, validTo, errorStatus, infoStatus);
		}
		internal void WriteCertificateRecord(byte[] certData, string subject, string issuer, string validTo, bool exists)
		{
			if (events != null)
			{
				events.OnOutputFlag(certData, subject, issuer, validTo, exists);
			}
			// The flag is written as "True" or "False".
			output.WriteLine("{0}\t{1}\t{2}\t{3}", subject, issuer, validTo, exists);
		}
		internal void WriteStoreEntry(string message, int entryStoreType, string entryStoreName, int code)
		{
			if (events != null)
			{
				events.OnOutputIndexed(message, entryStoreType, entryStoreName, code);
			}
			output.WriteLine("{0}\t{1}\t{2}\t{3}", message, entryStoreType, entryStoreName, code);
		}
		/// <summary>
		/// Errors go only to the event and are never added to output.
		/// </summary>
		public override void FireError(int code, string message)
		{
			if (events != null)
			{
				events.OnOutputCode(code, message);
			}
		}
		/// <summary>
		/// Needs output to be set, which happens only at the start of an operation; the initial
		/// null makes earlier calls fail.
		/// </summary>
		internal void AppendLine(string line)
		{
			if (events != null)
			{
				events.OnOutputText(line);
			}
			output.WriteLine(line);
		}
	}
}
