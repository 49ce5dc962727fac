namespace PaymentGateway {
  /// <summary>
  /// The Windows system certificate stores (crypt32 through nsoftware.Sys). The stand-in
  /// nsoftware.Sys has no system stores, so every store opens empty.
  /// </summary>
  internal sealed class WindowsStoreProvider : SshCertificateStore {
    public override void Write(int storeType, byte[] data, string password) {
      Passphrase = password;
      FormatId = storeType;
    }
  }
}
