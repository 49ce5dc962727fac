namespace nsoftware.InPay {
  /// <summary>Gateways for Icharge. The values are the engine's gateway numbers (GatewayFieldConfigurator): 1 Authorize.Net, 6 PayPal Payflow Pro, 22 PayPal Payflow Link; other numbers are set by casting.</summary>
  public enum IchargeGateways {
    gwNoGateway = 0,
    chgwAuthorizeNet = 1,
    chgwPayflowPro = 6,
    chgwPayflowLink = 22,
  }
}
