namespace PaymentGateway {
  /// <summary>The key parts handed to a KeyEncoder (RSA or DSA, public or private); each encoder
  /// checks which spec class it got.</summary>
  internal interface DsaKeySpec {
  }
}
