namespace nsoftware.InPay {
  /// <summary>ACH payment types for Echeck.</summary>
  public enum EcheckPaymentTypes {
    ptWEB = 0,
  }
}
