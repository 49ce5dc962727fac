namespace PaymentGateway {
  /// <summary>The content type identifier of a PKCS#7 ContentInfo.</summary>
  internal sealed class Asn1ContentType : Asn1ObjectIdentifier {
  }
}
