namespace PaymentGateway {
  /// <summary>
  /// A TLS connection a handshake context may belong to (TlsHandshakeContext.Transport); it
  /// knows the key size of the negotiated key exchange (GetKeyExchangeBits(), in bits).
  /// </summary>
  internal abstract class TlsConnection {
    public abstract int GetKeyExchangeBits();
  }
}
