namespace PaymentGateway {
  /// <summary>The certificate serial number: an INTEGER of any length, content kept as read.</summary>
  internal sealed class Asn1SetOfAlgorithms : Asn1RawInteger {
  }
}
