namespace PaymentGateway {
  /// <summary>One certificate a store holds: the decoded certificate, the name it is found by
  /// (its subject), its key usage flags and whether the store holds its private key.</summary>
  internal sealed class CertificateEntry {
    internal ExtendedCertificateOrCertificate Certificate = null;
    internal string Name = "";
    internal bool HasPrivateKey = false;
    internal int Usage = 0;
  }
}
