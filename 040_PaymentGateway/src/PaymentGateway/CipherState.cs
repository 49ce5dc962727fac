namespace PaymentGateway {
  /// <summary>
  /// The record cipher of one direction of a TLS connection: the negotiated suite B, keyed by
  /// G(key, MAC secret) and given its IV by N(iv); mh() tells whether it is keyed.
  /// </summary>
  internal sealed class CipherState {
    public CipherSuiteNames B;
    private byte[] key;
    private byte[] iv;
    private byte[] macSecret;

    /// <summary>Whether the keys are set.</summary>
    public bool mh() {
      return key != null;
    }

    /// <summary>Sets the encryption key and the MAC secret.</summary>
    public void G(byte[] key, byte[] secret) {
      this.key = key;
      macSecret = secret;
      Apply();
    }

    /// <summary>Sets the IV.</summary>
    public void N(byte[] iv) {
      this.iv = iv;
      Apply();
    }

    private void Apply() {
      if (B != null && key != null && iv != null) B.A(key, iv);
    }
  }
}
