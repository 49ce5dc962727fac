namespace PaymentGateway {
  /// <summary>Small INTEGER field (versions, counts).</summary>
  internal sealed class Asn1Int : Asn1Integer {
  }
}
