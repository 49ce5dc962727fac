namespace PaymentGateway {
  /// <summary>A private key (RSA or DSA) as the key encoders hand it out; the key parts are read
  /// through the IBlock* interfaces each encoding also implements.</summary>
  internal interface IPrivateKeyData {
    byte[] GetBytes();
  }
}
