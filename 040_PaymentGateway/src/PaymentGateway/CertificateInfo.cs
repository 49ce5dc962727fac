using System;

namespace PaymentGateway {
  /// <summary>
  /// The fields a store reads from one certificate (or a bare key): the store fills them through the
  /// setters, Certificate2 reads them back. The validity dates are set as effective/expiration date
  /// and read as valid from/to; the entry name is the id the store looks the key up by; the key
  /// algorithm is the public key algorithm; the thumbprint is the SHA-1 one. Key id, container,
  /// provider, subject key id and signature algorithm name come only from native stores and stay
  /// empty otherwise.
  /// </summary>
  internal class CertificateInfo {
    private byte[] encoded = new byte[0];
    private string publicKeyAlgorithm = "";
    private string thumbprintMD5 = "";
    private string thumbprintSHA1 = "";
    private string thumbprintSHA256 = "";
    private int keyLength = 0;
    private string effectiveDate = "";
    private string expirationDate = "";
    private ObjectList extensions = null;
    private string issuer = "";
    private string name = "";
    private string serialNumber = "";
    private string signatureAlgorithm = "";
    private string subject = "";
    private string version = "";
    private int usage = 0;
    private bool hasPrivateKey = false;
    protected internal string keyId = "";
    protected internal string containerName = "";
    protected internal string providerName = "";
    protected internal string subjectKeyId = "";
    protected internal string signatureAlgorithmName = "";

    public void SetEncoded(byte[] value) { encoded = value; }
    public byte[] GetEncoded() { return encoded; }
    public void SetPublicKeyAlgorithm(string value) { publicKeyAlgorithm = value; }
    public string GetPublicKeyAlgorithm() { return publicKeyAlgorithm; }
    public string GetKeyAlgorithm() { return publicKeyAlgorithm; }
    public void SetThumbprintMD5(string value) { thumbprintMD5 = value; }
    public void SetThumbprintSHA1(string value) { thumbprintSHA1 = value; }
    public void SetThumbprintSHA256(string value) { thumbprintSHA256 = value; }
    public string GetThumbprint() { return thumbprintSHA1; }
    public void SetKeyLength(int value) { keyLength = value; }
    public void SetEffectiveDate(string value) { effectiveDate = value; }
    public string GetValidFrom() { return effectiveDate; }
    public void SetExpirationDate(string value) { expirationDate = value; }
    public string GetValidTo() { return expirationDate; }
    public void SetExtensions(ObjectList value) { extensions = value; }
    public ObjectList GetExtensions() { return extensions; }
    public void SetIssuer(string value) { issuer = value; }
    public string GetIssuer() { return issuer; }
    public void SetName(string value) { name = value; }
    public string GetId() { return name; }
    public void SetSerialNumber(string value) { serialNumber = value; }
    public void SetSignatureAlgorithm(string value) { signatureAlgorithm = value; }
    public string GetSignatureAlgorithm() { return signatureAlgorithm; }
    public string GetSignatureAlgorithmName() { return signatureAlgorithmName; }
    public void SetSubject(string value) { subject = value; }
    public string GetSubject() { return subject; }
    public void SetVersion(string value) { version = value; }

    /// <summary>The version as set, as a number (0 when unset or not a number).</summary>
    public int GetVersion() {
      int result;
      return int.TryParse(version, out result) ? result : 0;
    }

    public void SetUsage(int value) { usage = value; }
    public void SetHasPrivateKey(bool value) { hasPrivateKey = value; }
    public bool HasPrivateKey() { return hasPrivateKey; }
    public string GetKeyId() { return keyId; }
    public string GetContainerName() { return containerName; }
    public string GetProviderName() { return providerName; }
    public string GetSubjectKeyId() { return subjectKeyId; }
  }
}
