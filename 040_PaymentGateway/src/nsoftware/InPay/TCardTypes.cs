namespace nsoftware.InPay {
  /// <summary>Card types; ctUnknown (0) lets the engine take the type from the number.</summary>
  public enum TCardTypes {
    ctUnknown = 0,
  }
}
