namespace nsoftware.InPay {
  /// <summary>Gateways for Echeck (engine gateway numbers); other numbers are set by casting.</summary>
  public enum EcheckGateways {
    gwNoGateway = 0,
  }
}
