namespace nsoftware.InPay {
  /// <summary>Gateways for Retail (engine gateway numbers); other numbers are set by casting.</summary>
  public enum RetailGateways {
    gwNoGateway = 0,
  }
}
