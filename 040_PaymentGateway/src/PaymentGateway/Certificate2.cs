/*
 * Wraps one certificate, opened from a store buffer, a string or an existing CertificateInfo, and
 * exposes its fields, extensions, keys and export forms. Load and the setters record store type,
 * store bytes, password and subject, then CreateSession picks an IClientSession by store type and
 * asks it to open the certificate, which yields the CertificateInfo that most getters read.
 * Extensions are read lazily from CertificateInfo into a cached ObjectList, and the extension
 * setters edit that list in place. The extension setters require editable, which only the
 * parameterless constructor or SetEditable turns on. The store setters must run before the first
 * open, because opening sets loaded and blocks them from then on.
 */
namespace PaymentGateway {
using System;


internal sealed class Certificate2 : CertificateBase,
IDescriptiveProps, IDisposable {
    /// <summary>
    /// Builds a new four-entry array on each call, so a caller may change it without affecting
    /// later calls.
    /// </summary>
    string[] IDescriptiveProps.GetDescriptiveProps() {
        string[] a = new string[4];
        a[0] = "StoreType";
        a[1] = "Store";
        a[2] = "StorePassword";
        a[3] = "Subject";
        return a;
    }

    /// <summary>
    /// Returns true in every state.
    /// </summary>
    bool IDescriptiveProps.GetShouldSerialize() {
        return true;
    }

    /// <summary>
    /// Commits the session that CreateSession made. When no session exists, as after the
    /// CertificateInfo constructor, this does nothing.
    /// </summary>
    public void Dispose() {
        if (session != null) {
            session.Commit();
        }
    }

    #region class variables and properties
    /// <summary>
    /// An empty value makes GetCertificateData rebuild this from the encoded certificate on its
    /// next call. Load fills it from its byte-array password argument.
    /// </summary>
    private byte[] rawCertificate = Platform.EmptyBytes;
    /// <summary>
    /// Default store bytes, used if CreateSession runs before any store is given.
    /// </summary>
    private byte[] storeBytes = BufferUtil.ToBytes("MY");

    /// <summary>
    /// Set together with storePassword in Load and SetStoreName, and passed to the session when
    /// private key data is fetched.
    /// </summary>
    private string keyPassword = "";
    private string loadedSubject = "";
    private string storePassword = "";
    private string subject = "";

    /// <summary>
    /// -1 means the key type has not been worked out yet. GetKeyType caches its result here.
    /// </summary>
    private int keyType = -1;

    // certificate store type
    private int storeType = 0;

    private CertificateInfo certInfo = null;
    /// <summary>
    /// Stays null until GetExtensions runs with a non-null certInfo. The extension setters change
    /// this list, not certInfo.
    /// </summary>
    private ObjectList extensions = null;
    private IClientSession session = null;
    /// <summary>
    /// editable gates the extension and key-usage setters. loaded becomes true on the first open
    /// and makes the store setters throw code 290.
    /// </summary>
    private bool editable = false;
    private bool loaded = false;


    /// <summary>
    /// Default constructor.
    /// </summary>
    public Certificate2() {
        // Starts a blank, editable certificate whose extensions can be built up through the
        // setters.
        editable = true;
        certInfo = new CertificateInfo();
    }

    /// <summary>
    /// Wraps existing info read-only. No session is created, so session-backed getters return "",
    /// null, 0 or false, and GetChain returns null.
    /// </summary>
    public Certificate2(CertificateInfo cert) {
        certInfo = cert;
        editable = false;
    }

    /// <summary>
    /// Initializes from a store byte[], password, and optional subject.
    /// </summary>
    public Certificate2(int certStoreTypes, byte[] certStore, string certStorePassword,
        string certSubject, byte[] certStorePasswordBytes) : this() {
        // this() has already set editable to true, so it is turned off again before the store
        // content is opened.
        editable = false;
        Load(certStoreTypes, certStore, certStorePassword, certSubject,
            certStorePasswordBytes);
    }


    public Certificate2(int certStoreTypes, byte[] certStore, string certStorePassword,
        string certSubject) : this(certStoreTypes, certStore, certStorePassword,
        certSubject, Platform.EmptyBytes) {
    }


    public Certificate2(int certStoreTypes, string certStore, string certStorePassword,
        string certSubject) : this(certStoreTypes, BufferUtil.ToBytes(certStore), certStorePassword,
        certSubject, Platform.EmptyBytes) {
    }

    public Certificate2(int certStoreTypes, string certStore, string certStorePassword,
        byte[] certStorePasswordBytes) : this(certStoreTypes, BufferUtil.ToBytes(certStore),
        certStorePassword, "", certStorePasswordBytes) {
    }

    public Certificate2(int certStoreTypes, byte[] certStore, string certStorePassword,
        byte[] certStorePasswordBytes) : this(certStoreTypes, certStore,
        certStorePassword, "", certStorePasswordBytes) {
    }

    /// <summary>
    /// Treats the bytes as a store of type 9, with an empty password and subject "*".
    /// </summary>
    public Certificate2(byte[] certificateData) : this(9, certificateData, "", "*", Platform.EmptyBytes) {
    }

    /// <summary>
    /// Converts the text to bytes and opens it as store type 8, with an empty password and subject
    /// "*".
    /// </summary>
    public Certificate2(string certificateData) : this(8, BufferUtil.ToBytes(certificateData), "", "*",
        Platform.EmptyBytes) {
    }

    #endregion


    /// <summary>
    /// Order matters here: CreateSession reads storeType, storeBytes and storePassword, so all
    /// three are set before it runs. The byte-array argument is kept as rawCertificate and is also
    /// passed, with the subject, to OpenBytes. After this, every store setter throws.
    /// </summary>
    private void Load(int certStoreTypes, byte[] certStore, string certStorePassword,
        string certSubject, byte[] certStorePasswordBytes) {

        storeType = certStoreTypes;
        storeBytes = BufferUtil.Copy(certStore);
        storePassword = certStorePassword;
        subject = certSubject;
        rawCertificate = BufferUtil.Copy(certStorePasswordBytes);

        keyPassword = certStorePassword;

        CreateSession();
        certInfo = session.OpenBytes(certSubject,
            certStorePasswordBytes);
        loadedSubject = certSubject;
        loaded = true;
    }

    /// <summary>
    /// The tests run in order, so types 11 and 12 pick the PKCS provider even when UseNativeStore
    /// is set, and in every other case the native flag takes precedence. For example, type 9 with
    /// non-empty store bytes reaches the SSH branch, and because 9 is neither 6 nor 8 the store
    /// bytes are also copied into rawCertificate. Types 4 and 5, and negative types, throw code 271
    /// unless the native flag is set.
    /// </summary>
    private void CreateSession() {
        if ((storeType == 11) || (storeType == 12)) {
            session = new PkcsStoreProvider();
        } else if (ChannelState.UseNativeStore) {
            session = new WindowsStoreProvider();
        } else if ((storeType == 0) || (storeType == 1)) {
            session = new PemStoreProvider();
        } else if (storeType >= 6) {
            session = new SshCertificateStore();
            if ((storeBytes.Length > 0) && (storeType != 6 && storeType != 8)) {
                rawCertificate = BufferUtil.Copy(storeBytes);
            }
        } else if ((storeType == 2) || (storeType == 3)) {
            session = new JavaStoreProvider();
        } else {
            throw new CodedException(271, "Store type not supported.");
        }
        // Every branch that does not throw reaches this line and hands the session its type, bytes
        // and password.
        session.Write(storeType, storeBytes, storePassword);
    }

    public IClientSession GetStore() {
        return session;
    }

    public bool IsEditable() {
        return editable;
    }

    public void SetEditable(bool br) {
        editable = br;
    }

    public byte[] GetStoreBytes() {
        return storeBytes;
    }

    /// <summary>
    /// Returns storePassword, the value written by SetStoreName or by a constructor's password
    /// argument.
    /// </summary>
    public string GetStoreName() {
        return storePassword;
    }

    public int GetStoreType() {
        return storeType;
    }

    public void SetStoreType(int ct) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        storeType = ct;
    }

    public void SetStoreBytes(byte[] csd) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        storeBytes = BufferUtil.Copy(csd);
    }

    public void SetStoreBytesRange(byte[] certStore, int storeOffset, int storeLength) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        // Copies only the slice from storeOffset to storeOffset + storeLength.
        storeBytes = BufferUtil.CopyRange(certStore, storeOffset, storeLength);
    }

    /// <summary>
    /// Sets both password fields and rebuilds the session at once. Store type and bytes should be
    /// set first, because CreateSession reads them.
    /// </summary>
    public void SetStoreName(string certStorePassword) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        storePassword = certStorePassword;
        keyPassword = certStorePassword;
        CreateSession();
    }

    /// <summary>
    /// The argument becomes the subject. The session is created if none exists, the certificate is
    /// opened with the current rawCertificate, and loaded is set, so this can succeed at most once.
    /// </summary>
    public void SetKeyPassword(string certSubject) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        subject = certSubject;
        if (session == null) {
            CreateSession();
        }
        certInfo = session.OpenBytes(certSubject,
            rawCertificate);
        loaded = true;
    }

    /// <summary>
    /// Calls session.OpenBytes without a null check, so a session must already exist, for example
    /// from SetStoreName.
    /// </summary>
    public void SetRawCertificate(byte[] certStorePasswordBytes) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        rawCertificate = BufferUtil.Copy(certStorePasswordBytes);
        certInfo = session.OpenBytes(subject,
            certStorePasswordBytes);
        loaded = true;
    }

    public void SetRawCertificateRange(byte[] certStorePasswordBytes, int passwordOffset,
        int passwordLength) {
        if (loaded) {
            throw new CodedException(290, "This field cannot be set if a certificate is " +
                "already loaded.");
        }
        // rawCertificate receives only the requested slice.
        rawCertificate = BufferUtil.CopyRange(certStorePasswordBytes,
            passwordOffset,
            passwordLength);
        certInfo = session.OpenBytes(subject,
            certStorePasswordBytes);
        loaded = true;
    }

    // Intermediate certificates.
    public Certificate2[] GetChain() {
        // Returns null when there is no session. Otherwise it lists the items for this
        // certificate's id, and any exception is rethrown as code 274 with the original message
        // appended.
        if (session == null) {
            return null;
        }

        try {
            return session.ListItems(certInfo.GetId());
        } catch (System.Exception ex) {
            throw new CodedException(274, "Unable to retrieve certificate chain: " +
                CodedException.GetMessage(ex));
        }
    }

    public byte[] GetCertificateBytes() {
        // An OptionFlags value of 1 selects the XML export. Any other value returns the
        // certificate data.
        return KeyFormatUtil.OptionFlags == 1 ? GetExportData() : GetCertificateData();
    }

    /// <summary>
    /// Fills rawCertificate lazily. For store types 13 and 10 the encoded bytes are stored as they
    /// are, and for other types they are wrapped as PEM with the label CERTIFICATE. When the
    /// encoded bytes are empty, nothing is cached and the next call tries again. Once filled, the
    /// cached value is returned on every call.
    /// </summary>
    public byte[] GetCertificateData() {
        if (rawCertificate == null || rawCertificate.Length == 0) {
            byte[] bArr = GetNativeBytes();
            if (storeType == 13 || storeType == 10) {
                rawCertificate = bArr;
            } else if (bArr.Length > 0) {
                rawCertificate = BufferUtil.ToPem(bArr, "CERTIFICATE");
            }
        }
        return rawCertificate;
    }

    public byte[] GetExportData() {
        return ExportCertificate(true);
    }

    public byte[] ExportCertificate(bool AddXmlHeaders) {
        if (certInfo == null) {
            return Platform.EmptyBytes;
        }

        byte[] bArr = GetNativeBytes();
        string str = "";
        // Key XML is built when the certificate reports a private key or has no encoded bytes.
        // With headers, private-key XML is tried first, and the public-key XML is used whenever
        // that comes back empty. Otherwise the encoded bytes are Base64-encoded inside
        // X509Certificate and X509Data elements.
        if (certInfo.HasPrivateKey() || bArr == null || bArr.Length <= 0) {
            if (AddXmlHeaders) {
                str = GetXmlWithPrivateKey();
            }
            if (BufferUtil.IsEmpty(str)) {
                str = GetPublicKeyXml();
            }
        } else {
            str = "<X509Data><X509Certificate>";
            str = str + BufferUtil.GetString(BufferUtil.Base64Encode(bArr, 0, bArr.Length, true, 72));
            str = str + "</X509Certificate></X509Data>";
        }
        return BufferUtil.ToBytes(str);
    }

    public byte[] GetNativeBytes() {
        return certInfo == null ? Platform.EmptyBytes : certInfo.GetEncoded();
    }

    public string GetSubjectAltNames() {
        string str = "";
        byte[] A2 = GetExtensionBytes("2.5.29.17");
        if (A2 != null && A2.Length > 0) {
            GeneralNames x509SubjectAlternateName = new GeneralNames();
            x509SubjectAlternateName.DecodeRequired(A2);
            for (int i = 0; i < x509SubjectAlternateName.ChildCount(); i++) {
                GeneralName x509Extension = (GeneralName) x509SubjectAlternateName.GetChild(i);
                if (x509Extension.Value != null) {
                    if (str.Length > 0) {
                        str = str + ", ";
                    }
                    str = str + x509Extension.Value;
                }
            }
        }
        return str;
    }

    public string GetSubjectAltNameText() {
        byte[] A2 = GetExtensionBytes("2.5.29.17");
        return (A2 == null || A2.Length <= 0) ? "" : KeyFormatUtil.FormatSubjectAltNames(A2);
    }

    /// <summary>
    /// Goes through SetExtension, so it throws code 202 unless editable is set.
    /// </summary>
    public void SetSubjectAltNames(string altNames) {
        SetExtension("2.5.29.17", KeyFormatUtil.ParseSubjectAltNames(altNames).GetBytes());
    }

    /// <summary>
    /// Loads the cache on first use, then does a linear search for an exact OID string match and
    /// returns the first one. Returns an empty array when nothing matches or when there is no
    /// certInfo.
    /// </summary>
    public byte[] GetExtensionBytes(string oid) {
        if (extensions == null) {
            GetExtensions();
        }
        if (extensions != null) {
            for (int i = 0; i < extensions.Size(); i++) {
                var extension = (NamedBinaryValue) extensions.ItemAt(i);
                if (oid.Equals(extension.GetName())) {
                    return extension.GetData();
                }
            }
        }
        return Platform.EmptyBytes;
    }

    /// <summary>
    /// Replaces the data of the first entry with this OID, or appends a new entry holding a copy of
    /// value. When no extension list can be obtained because certInfo is null, nothing is stored
    /// and no error is raised.
    /// </summary>
    public void SetExtension(string oid, byte[] value) {
        if (!editable) {
            throw new CodedException(202, "This property may not be set when a certificate " +
                "is loaded.");
        }
        if (extensions == null) {
            GetExtensions();
        }

        if (extensions != null) {
            bool found = false;
            for (int i = 0; i < extensions.Size(); i++) {
                var extension = (NamedBinaryValue) extensions.ItemAt(i);
                if (oid.Equals(extension.GetName())) {
                    extension.SetData(value);
                    found = true;
                    break;
                }
            }

            if (!found) {
                extensions.Add(new NamedBinaryValue(oid, BufferUtil.Copy(value), false));
            }
        }
    }

    public ObjectList GetExtensions() {
        if (extensions == null && certInfo != null) {
            extensions = certInfo.GetExtensions();
        }
        return extensions;
    }

    public string GetEnhancedKeyUsageText() {
        byte[] A2 = GetExtensionBytes("2.5.29.37");
        if (A2 != null && A2.Length > 0) {
            string str = "";
            var extendedKeyUsage = new ExtKeyUsage();
            extendedKeyUsage.DecodeRequired(A2);
            for (int i = 0; i < extendedKeyUsage.ChildCount(); i++) {
                Asn1ObjectIdentifier oid = (Asn1ObjectIdentifier) extendedKeyUsage.GetChild(i);
                str = str + (str.Length > 0 ? ", " : "") + oid.oidText;
            }
            return str;
        } else {
            return "";
        }
    }

    /// <summary>
    /// Splits on commas and trims each entry, so "1.2.3, 1.2.4" yields two OIDs. The result
    /// replaces any existing extension of this OID rather than adding to it.
    /// </summary>
    public void SetEnhancedKeyUsage(string keyPurposeIDs) {
        if (!editable) {
            throw new CodedException(202, "This property may not be set when a certificate " +
                "is loaded.");
        }

        var x509EnhancedKeyUsage = new ExtKeyUsage();

        string[] keyPurposeIDArr = BufferUtil.Split(keyPurposeIDs, ",");
        for (int i = 0; i < keyPurposeIDArr.Length; i++) {
            string keyPurpose = keyPurposeIDArr[i].Trim();
            var oid = new Asn1ObjectIdentifier();
            oid.oidText = keyPurpose;
            x509EnhancedKeyUsage.AddChild(oid);
        }

        SetExtension("2.5.29.37", x509EnhancedKeyUsage.GetBytes());
    }

    public string GetIssuer() {
        return certInfo == null ? "" : certInfo.GetIssuer();
    }

    public string GetValidFrom() {
        return certInfo == null ? "" : certInfo.GetValidFrom();
    }

    public string GetValidTo() {
        return certInfo == null ? "" : certInfo.GetValidTo();
    }

    /// <summary>
    /// Returns -1 before the valid-from date, 1 after the valid-to date, and 0 within both bounds
    /// inclusive. The current time is formatted to text and parsed back, so it goes through the
    /// same DateValue.ParseDate as the certificate dates.
    /// </summary>
    public int CompareValidity() {
        DateTime dtm_now = DateValue.ParseDate(DateValue.FormatNow("dd-MMM-yyyy HH:mm:ss"));
        DateTime dtm_effective = DateValue.ParseDate(GetValidFrom());
        DateTime dtm_expire = DateValue.ParseDate(GetValidTo());
        if (dtm_now.CompareTo(dtm_effective) < 0) {
            return -1;
        } else if (dtm_now.CompareTo(dtm_expire) > 0) {
            return 1;
        } else {
            return 0;
        }
    }

    public string GetIdentifier() {
        if (certInfo == null) {
            // property wasn't specified so just return it
            return subject;
        } else {
            // store and cert were specified so return the subject from the cert properties
            return certInfo.GetSubject();
        }
    }

    public string GetThumbprint() {
        return certInfo == null ? "" : certInfo.GetThumbprint();
    }

    public string GetKeyAlgorithm() {
        return session == null ? "" : session.GetValue(certInfo.GetId());
    }

    public bool HasPrivateKey() {
        return session != null && session.HasValue(certInfo.GetId());
    }

    public string GetKeyXml() {
        if (KeyFormatUtil.OptionFlags == 1) return GetXmlWithPrivateKey(); else return GetPrivateKeyBlob();
    }

    public string GetExportXml() {
        if (KeyFormatUtil.OptionFlags == 1) return GetPublicKeyXml(); else return GetPfxData();
    }

    /// <summary>
    /// Fetches the key data for this certificate's id using keyPassword.
    /// </summary>
    public string GetPrivateKeyBlob() {
        return session == null ? "" : session.FindValue(certInfo.GetId(), keyPassword);
    }

    /// <summary>
    /// Uses subject and rawCertificate rather than the certificate id.
    /// </summary>
    public string GetPfxData() {
        return session == null ? "" : session.GetBytesText(subject, rawCertificate);
    }

    /// <summary>
    /// An empty result is the signal ExportCertificate uses to fall back to the public-key XML.
    /// </summary>
    public string GetXmlWithPrivateKey() {
        if (session == null || !HasPrivateKey()) {
            return "";
        }
        return KeyFormatUtil.ExportKeyXml(this, true);
    }

    public string GetPublicKeyXml() {
        return session == null ? "" : KeyFormatUtil.ExportKeyXml(this, false);
    }

    /// <summary>
    /// Returns 0 without a session. Otherwise the session status is used first. If that is also -1,
    /// the public key algorithm text decides: empty gives 0, "RSA_RSA" gives 1, "X957_DSA" gives 2,
    /// and anything else gives 255. The first result is cached, so a later SetPrivateKeyPassword
    /// call does not change it.
    /// </summary>
    public int GetKeyType() {
        if (session == null) {
            return 0;
        }

        if (keyType == -1) {
            keyType = session.GetStatus();
            if (keyType == -1) {
                string publicKeyAlgorithm = this.GetKeyAlgorithmOid();
                if (publicKeyAlgorithm == null || publicKeyAlgorithm.Length == 0) {
                    keyType = 0;
                } else if (publicKeyAlgorithm.Equals("RSA_RSA")) {
                    keyType = 1;
                } else if (publicKeyAlgorithm.Equals("X957_DSA")) {
                    keyType = 2;
                } else {
                    keyType = 255;
                }
            }
        }

        return keyType;
    }

    public string GetKeyAlgorithmOid() {
        return certInfo == null ? "" : certInfo.GetPublicKeyAlgorithm();
    }

    /// <summary>
    /// The argument is stored as the certificate's public key algorithm, and nothing is stored when
    /// certInfo is null.
    /// </summary>
    public void SetPrivateKeyPassword(string pubKeyAlg) {
        if (!editable) {
            throw new CodedException(202, "This property may not be set when a certificate " +
                "is loaded.");
        }
        if (certInfo != null) {
            certInfo.SetPublicKeyAlgorithm(pubKeyAlg);
        }
    }

    public int GetVersion() {
        return certInfo == null ? 0 : certInfo.GetVersion();
    }

    public string GetSignatureAlgorithm() {
        return certInfo == null ? "" : certInfo.GetSignatureAlgorithm();
    }

    public string GetSignatureAlgorithmName() {
        return certInfo == null ? "" : certInfo.GetSignatureAlgorithmName();
    }

    /// <summary>
    /// This and the next two getters read certInfo without a null check, so certInfo must be set.
    /// </summary>
    public string GetKeyId() {
        return certInfo.GetKeyId();
    }

    public string GetContainerName() {
        return certInfo.GetContainerName();
    }

    public string GetProviderName() {
        return certInfo.GetProviderName();
    }

    /// <summary>
    /// Masks in key usage bit order: bit 0 is the high bit of the first byte, as in ASN.1 bit
    /// strings. keyUsageNames matches this array index by index.
    /// </summary>
    protected internal static int[] keyUsageBits = {128,  // bit 0
  64,   // bit 1
  32,   // bit 2
  16,   // bit 3
  8,    // bit 4
  4,    // bit 5
  2,    // bit 6
  1};

    protected internal static string[] keyUsageNames = {"Digital Signatures",      // bit 0
  "Key Authentication",     // bit 1
  "Key Encryption",         // bit 2
  "Data Encryption",        // bit 3
  "Key Agreement",          // bit 4
  "Certificate Signing",    // bit 5
  "Key Signing",            // bit 6
  "Encryption Only"};

    /// <summary>
    /// Appends the name of each set mask and clears that bit, so any bits left over come out as hex
    /// under "Other Purposes". For example, flags 160 (128 + 32) give "Digital Signatures, Key
    /// Encryption".
    /// </summary>
    public string GetKeyUsageNames() {
        int usage = GetKeyUsageFlags();
        string str = "";

        if (usage != 0) {
            for (int i = 0; i < keyUsageBits.Length; i++) {
                if ((usage & keyUsageBits[i]) == keyUsageBits[i]) {
                    str = str + (str.Length > 0 ? ", " : "") + keyUsageNames[i];
                }
                usage &= ~keyUsageBits[i];
            }
        }

        if (usage != 0) {
            str = str + (str.Length > 0 ? ", " : "") + "Other Purposes: " + BufferUtil.ToHex((long) usage, 4);
        }

        return str;
    }


    /// <summary>
    /// Names match case-insensitively and unknown names are ignored. For example, "key encryption,
    /// Certificate Signing" gives 32 | 4 = 36. A total of 0 removes the extension through
    /// SetKeyUsageFlags.
    /// </summary>
    public void SetKeyUsageNames(string keyUsages) {
        if (!editable) {
            throw new CodedException(202, "This property may not be set when a certificate " +
                "is loaded.");
        }
        int keyUsageValue = 0;
        string[] keyUsageArray = BufferUtil.Split(keyUsages, ",");
        for (int i = 0; i < keyUsageArray.Length; i++) {
            string keyUsage = keyUsageArray[i].Trim();
            for (int j = 0; j < keyUsageNames.Length; j++) {
                if (BufferUtil.EqualsIgnoreCase(keyUsage, keyUsageNames[j])) {
                    keyUsageValue |= keyUsageBits[j];
                }
            }
        }
        SetKeyUsageFlags(keyUsageValue);
    }

    public int GetKeyUsageFlags() {
        byte[] A2 = GetExtensionBytes("2.5.29.15");
        if (A2 == null || A2.Length == 0) {
            return 0;
        } else {
            var X509KeyUsage = new Asn1BitString();
            X509KeyUsage.DecodeRequired(A2);
            int usage = BufferUtil.ToInt32(X509KeyUsage.content, 0,
                X509KeyUsage.content.Length);
            return usage & 255;
        }
    }

    /// <summary>
    /// A positive value is written as a two-byte bit string and stored. Zero or a negative value
    /// removes the first key usage entry, if there is one, from the cached extension list.
    /// </summary>
    public void SetKeyUsageFlags(int usage)
    {
        if (!editable)
        {
            throw new CodedException(202, "This property may not be set when a certificate " +
                "is loaded.");
        }

        if (usage > 0)
        {
            Asn1BitString bitString = new Asn1BitString();
            bitString.content = BufferUtil.FromInt32(usage, 2);
            SetExtension("2.5.29.15", bitString.GetBytes());
        }
        else
        {
            if (extensions == null)
            {
                GetExtensions();
            }
            if (extensions != null)
            {
                for (int i = 0; i < extensions.Size(); i++)
                {
                    NamedBinaryValue extension = (NamedBinaryValue)extensions.ItemAt(i);
                    if ("2.5.29.15".Equals(extension.GetName()))
                    {
                        extensions.RemoveAtIndex(i);
                        break;
                    }
                }
            }
        }
    }

    public string GetSubjectKeyId() {
        return certInfo == null ? "" : certInfo.GetSubjectKeyId();
    }

    public IPrivateKeyData GetRsaKey() {
        return session == null ? null : session.GetNamedItem(certInfo.GetId(), keyPassword);
    }

    public DsaKeyParameters GetDsaKey() {
        return session == null ? null : session.GetReader(subject, rawCertificate);
    }

    public nint GetHandle() {
        return session == null ? System.IntPtr.Zero : session.GetHandle();
    }

    /// <summary>
    /// Builds an SSH-style public key blob and returns a colon-separated fingerprint of it. If
    /// GetDsaKey gives nothing but PFX data exists, the PFX text is parsed into a new Certificate2,
    /// which opens it as store type 9, and its key is used. For key type 1 it writes "ssh-rsa",
    /// then PublicExponent and GetNode. For key type 2 it writes an empty string, then P, Q, G and
    /// PublicValue. Any other type leaves the blob empty and returns "".
    /// </summary>
    public string GetSshPublicKey() {
        string fingerprint = "";
        try {
            TlsReader writer = new TlsReader();
            DsaKeyParameters key = GetDsaKey();

            if (key == null && GetPfxData().Length > 0) {
                var copy = new Certificate2(BufferUtil.ParseBytes(GetPfxData()));
                key = copy.GetDsaKey();
            }
            if (key != null) {
                if (GetKeyType() == 1) // RSA
                {
                    var rsaKey = key as IBlockCursor; // Cast to RSA
                    if (rsaKey == null && GetPfxData().Length > 0) {
                        var rsaCopy = new Certificate2(BufferUtil.ParseBytes(GetPfxData()));
                        rsaKey = rsaCopy.GetDsaKey() as IBlockCursor;
                    }

                    if (rsaKey != null) {
                        writer.WriteString("ssh-rsa");
                        writer.WriteBytes(rsaKey.PublicExponent().ToByteArray());
                        writer.WriteBytes(rsaKey.GetNode().ToByteArray());
                    }
                } else if (GetKeyType() == 2) // DSA
                {
                    var dsaKey = key as IBlockWriter; // cast to DSA
                    if (dsaKey != null) {
                        writer.WriteString("");
                        writer.WriteBytes(dsaKey.CreateBlockSet().GetP().ToByteArray());
                        writer.WriteBytes(dsaKey.CreateBlockSet().GetQ().ToByteArray());
                        writer.WriteBytes(dsaKey.CreateBlockSet().GetG().ToByteArray());
                        writer.WriteBytes(dsaKey.PublicValue().ToByteArray());
                    }
                }
            }

            if (writer.Length() > 0) {
                byte[] blob = writer.ToArray();

                // Applies transform 6 and then transform 8 to the blob to get the digest.
                byte[] digest = BufferUtil.Transform(8, BufferUtil.Transform(6, blob));

                // Takes two digest bytes as characters per step and separates the pairs with
                // colons, so "ab12" becomes "ab:12". This expects an even number of bytes.
                for (int i = 0; i < digest.Length;) {
                    fingerprint += (char) digest[i++];
                    fingerprint += (char) digest[i++];
                    if (i < digest.Length) {
                        fingerprint += ":";
                    }
                }
            }
        } catch (CodedException) {
        }

        return fingerprint;
    }

    /// <summary>The charset the component's text properties are read and written in.</summary>
    public string GetCharset() {
        return BufferUtil.GetDefaultEncoding().WebName;
    }

    /// <summary>
    /// Asks certInfo, whereas HasPrivateKey asks the session.
    /// </summary>
    public bool HasAnyPrivateKey() {
        return certInfo != null && certInfo.HasPrivateKey();
    }

    /// <summary>
    /// Makes a shallow copy, so the clone shares the session, certInfo, extension list and byte
    /// arrays. An extension edit through one copy shows in the other, and disposing either commits
    /// the same session.
    /// </summary>
    public override object Clone() {
        return MemberwiseClone();
    }
}
}
