namespace PaymentGateway {
  /// <summary>A public key (RSA or DSA) as the key encoders hand it out; the key parts are read
  /// through the IBlock* interfaces each encoding also implements.</summary>
  internal interface DsaKeyParameters {
    byte[] GetBytes();
  }
}
