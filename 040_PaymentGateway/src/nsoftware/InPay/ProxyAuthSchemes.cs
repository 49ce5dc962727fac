namespace nsoftware.InPay {
  /// <summary>Proxy authorization schemes.</summary>
  public enum ProxyAuthSchemes {
    authBasic = 0,
  }
}
