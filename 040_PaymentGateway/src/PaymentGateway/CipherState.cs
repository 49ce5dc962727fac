namespace PaymentGateway {
  /// <summary>
  /// The record cipher of one direction of a TLS connection: the negotiated suite B, keyed by
  /// SetKey(key, MAC secret) and given its IV by SetIV(iv); HasKey() tells whether it is keyed.
  /// </summary>
  internal sealed class CipherState {
    public CipherSuiteNames suite;
    private byte[] key;
    private byte[] iv;
    private byte[] macSecret;

    /// <summary>Whether the keys are set.</summary>
    public bool HasKey() {
      return key != null;
    }

    /// <summary>Sets the encryption key and the MAC secret.</summary>
    public void SetKey(byte[] key, byte[] secret) {
      this.key = key;
      macSecret = secret;
      Apply();
    }

    /// <summary>Sets the IV.</summary>
    public void SetIV(byte[] iv) {
      this.iv = iv;
      Apply();
    }

    private void Apply() {
      if (suite != null && key != null && iv != null) suite.SetKey(key, iv);
    }
  }
}
