namespace PaymentGateway {
  /// <summary>Small INTEGER field (versions, counts); t and Number are its value.</summary>
  internal sealed class Asn1Int : Asn1Integer {
    internal int t { get => integerValue; set => integerValue = value; }
    internal int Number => integerValue;
  }
}
