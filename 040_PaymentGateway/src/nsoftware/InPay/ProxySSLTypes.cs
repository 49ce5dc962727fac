namespace nsoftware.InPay {
  /// <summary>How SSL is used with the proxy.</summary>
  public enum ProxySSLTypes {
    psAutomatic = 0,
  }
}
