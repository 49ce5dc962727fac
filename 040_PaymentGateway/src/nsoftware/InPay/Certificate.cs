/*
 * Wraps a Certificate2 instance and exposes it as a public certificate object. Each constructor
 * and property accessor forwards to one call on that instance. Any CodedException from a forwarded
 * call is caught and rethrown as InPayException, so callers see a single exception type. Byte
 * arrays handed in through constructors and byte[] setters are cloned first, so later edits to the
 * caller's array do not reach the wrapped instance, while byte[] getters return whatever the inner
 * object hands back. The internal constructor and Unwrap let the list classes move between wrapper
 * and inner object, and Dispose ends use of the wrapper.
 */
namespace nsoftware.InPay {
  using System;
  using System.ComponentModel;
  using System.ComponentModel.Design;
  using System.ComponentModel.Design.Serialization;
  using PaymentGateway;
  
  /// <summary>
  /// The serializer and converter are named by assembly-qualified strings, so they resolve only
  /// where that design assembly can be loaded; this type holds no compile-time reference to it.
  /// </summary>
  [DesignerSerializer("nsoftware.InPay.ObjectInstanceSerializer, nsoftware.InPay.Design, Version=6.0.0.0, Culture=neutral, PublicKeyToken=cdc168f89cffe9cf", "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
  [TypeConverter("nsoftware.InPay.ObjectInstanceConverter, nsoftware.InPay.Design, Version=6.0.0.0, Culture=neutral, PublicKeyToken=cdc168f89cffe9cf")]
  public class Certificate: ICloneable, IDisposable, IDescriptiveProps {
    /// <summary>
    /// The wrapper's only state; every member reads and writes through it. It is null after
    /// Dispose, and from then on accessors and Clone fail with NullReferenceException, which the
    /// CodedException handlers do not catch.
    /// </summary>
    private Certificate2 obj = null;

    /// <summary>
    /// Starts from an empty inner certificate that later property sets fill in.
    /// </summary>
    public Certificate() {
      obj = new Certificate2();
    }

    /// <summary>
    /// The path goes straight to the inner constructor; a load failure reported as CodedException
    /// surfaces here as InPayException.
    /// </summary>
    public Certificate(string certificateFile) {
      try {
        obj = new Certificate2(certificateFile);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    /// <summary>
    /// A null array is passed on as null rather than cloned; what the inner constructor does with
    /// null is decided there.
    /// </summary>
    public Certificate(byte[] certificateData) {
      try {
        obj = new Certificate2(certificateData != null ? (byte[])certificateData.Clone() : null);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    /// <summary>
    /// The enum is cast to its integer value because the inner constructor takes the store type as
    /// an int; the same cast appears in every store-based constructor and in StoreType.
    /// </summary>
    public Certificate(CertStoreTypes certStoreType, string store, string storePassword, string subject) {
      try {
        obj = new Certificate2((int) certStoreType, store, storePassword, subject);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    public Certificate(CertStoreTypes certStoreType, string store, string storePassword, byte[] encoded) {
      try {
        obj = new Certificate2((int) certStoreType, store, storePassword, encoded != null ? (byte[])encoded.Clone() : null);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    /// <summary>
    /// Here the store arrives as an in-memory blob instead of a store name; the blob is cloned when
    /// present, just as the encoded array is in the next overload.
    /// </summary>
    public Certificate(CertStoreTypes certStoreType, byte[] storeBlob, string storePassword, string subject) {
      try {
        obj = new Certificate2((int) certStoreType, storeBlob != null ? (byte[])storeBlob.Clone() : null, storePassword, subject);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    public Certificate(CertStoreTypes certStoreType, byte[] storeBlob, string storePassword, byte[] encoded) {
      try {
        obj = new Certificate2((int) certStoreType, storeBlob != null ? (byte[])storeBlob.Clone() : null, storePassword, encoded != null ? (byte[])encoded.Clone() : null);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }
    
    /// <summary>
    /// Adopts the given instance without copying it; Clone and the list wrappers use this, so the
    /// new wrapper and the caller share one inner object.
    /// </summary>
    internal Certificate(Certificate2 obj) {
      this.obj = obj;
    }

    /// <summary>
    /// Returns the live inner instance, not a copy, so changes made through it show up in this
    /// wrapper and in any other wrapper built on the same instance.
    /// </summary>
    internal Certificate2 Unwrap() {
      return obj;
    }

    /// <summary>
    /// DefaultValue tells designers and property grids which value counts as unchanged; it does not
    /// set the property.
    /// </summary>
    [DefaultValue("")]
    public string EffectiveDate {
      get {
        try {
          return obj.GetValidFrom();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// The getter returns the inner object's array without cloning it here, while the setter below
    /// clones its input.
    /// </summary>
    public byte[] EncodedB {
      get {
        try {
          return obj.GetCertificateBytes();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetRawCertificate(value != null ? (byte[])value.Clone() : null);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Text form of the same bytes that EncodedB reads, converted with the charset the inner object
    /// reports; a different charset makes the same bytes read back as different text.
    /// </summary>
    public string Encoded {
      get {
        try {
          return EncodingHelper.GetString(obj.GetCertificateBytes(), obj.GetCharset());
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetRawCertificate(EncodingHelper.GetBytes(value, obj.GetCharset()));
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

      /// <summary>
      /// Unlike the EncodedB setter, this passes the caller's array itself, with offset and length,
      /// instead of a clone; any check that the range fits the array is left to the inner call.
      /// </summary>
      public void SetEncoded(byte[] encoded, int offset, int length) {
      try {
        obj.SetRawCertificateRange(encoded, offset, length);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    [DefaultValue("")]
    public string ExpirationDate {
      get {
        try {
          return obj.GetValidTo();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string ExtendedKeyUsage {
      get {
        try {
          return obj.GetEnhancedKeyUsageText();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetEnhancedKeyUsage(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string Fingerprint {
      get {
        try {
          return obj.GetSshPublicKey();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string Issuer {
      get {
        try {
          return obj.GetThumbprint();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string PrivateKey {
      get {
        try {
          return obj.GetKeyXml();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue(false)]
    public bool PrivateKeyAvailable {
      get {
        try {
          return obj.HasPrivateKey();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string PrivateKeyContainer {
      get {
        try {
          return obj.GetKeyAlgorithm();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string PublicKey {
      get {
        try {
          return obj.GetExportXml();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string PublicKeyAlgorithm {
      get {
        try {
          return obj.GetKeyAlgorithmOid();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetPrivateKeyPassword(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue(0)]
    public int PublicKeyLength {
      get {
        try {
          return obj.GetVersion();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string SerialNumber {
      get {
        try {
          return obj.GetSignatureAlgorithm();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string SignatureAlgorithm {
      get {
        try {
          return obj.GetSignatureAlgorithmName();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Works like EncodedB, but for the store contents: the getter returns the inner array directly
    /// and the setter clones non-null input.
    /// </summary>
    public byte[] StoreB {
      get {
        try {
          return obj.GetStoreBytes();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetStoreBytes(value != null ? (byte[])value.Clone() : null);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Uses the same charset-based text conversion as Encoded, applied to the store bytes.
    /// </summary>
    public string Store {
      get {
        try {
          return EncodingHelper.GetString(obj.GetStoreBytes(), obj.GetCharset());
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetStoreBytes(EncodingHelper.GetBytes(value, obj.GetCharset()));
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

      /// <summary>
      /// Range variant of the StoreB setter; like SetEncoded, it forwards the caller's array
      /// without cloning.
      /// </summary>
      public void SetStore(byte[] store, int offset, int length) {
      try {
        obj.SetStoreBytesRange(store, offset, length);
      }
      catch (CodedException e) {
        throw new InPayException(e);
      }
    }

    [DefaultValue("")]
    public string StorePassword {
      get {
        try {
          return obj.GetStoreName();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetStoreName(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Values are cast between the enum and int. Casting an int that matches no named member does
    /// not throw; it comes back as an unnamed enum value.
    /// </summary>
    [DefaultValue(CertStoreTypes.cstUser)]
    public CertStoreTypes StoreType {
      get {
        try {
          return (CertStoreTypes) obj.GetStoreType();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetStoreType((int) value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string Subject {
      get {
        try {
          return obj.GetIdentifier();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetKeyPassword(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string SubjectAltNames {
      get {
        try {
          return obj.GetSubjectAltNames();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string ThumbprintMD5 {
      get {
        try {
          return obj.GetKeyId();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string ThumbprintSHA1 {
      get {
        try {
          return obj.GetContainerName();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }
    
    [DefaultValue("")]
    public string Usage {
      get {
        try {
          return obj.GetKeyUsageNames();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetKeyUsageNames(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Raw integer flags pass through unchanged in both directions, with no check against defined
    /// bits at this level.
    /// </summary>
    [DefaultValue(0)]
    public int UsageFlags {
      get {
        try {
          return obj.GetKeyUsageFlags();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
      set {
        try {
          obj.SetKeyUsageFlags(value);
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    [DefaultValue("")]
    public string Version {
      get {
        try {
          return obj.GetSubjectKeyId();
        }
        catch (CodedException e) {
          throw new InPayException(e);
        }
      }
    }

    /// <summary>
    /// Disposes the inner object through IDisposable and then drops the reference, so a second call
    /// finds obj null and does nothing.
    /// </summary>
    public void Dispose() {
      if (obj != null && obj != null) {
        ((IDisposable) obj).Dispose();
      }
      obj = null;
    }

    /// <summary>
    /// Clones the inner object and wraps the copy, instead of wrapping obj itself as the internal
    /// constructor alone would.
    /// </summary>
    public object Clone() {
      return new Certificate((Certificate2) obj.Clone());
    }

    /// <summary>
    /// Hidden from IntelliSense by EditorBrowsable. Returns the inner object's list when the inner
    /// object implements IDescriptiveProps, and an empty array otherwise.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public string[] GetDescriptiveProps() {
      if (obj is IDescriptiveProps) {
        return ((IDescriptiveProps) obj).GetDescriptiveProps();
      } else 
        return new string[0];
    }

    /// <summary>
    /// Delegates like GetDescriptiveProps but falls back to false, so a wrapper over an inner
    /// object without that interface reports nothing to serialize.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public bool GetShouldSerialize()
    {
      if (obj is IDescriptiveProps) {
        return ((IDescriptiveProps) obj).GetShouldSerialize();
      } else
        return false;
    }
  }
}
