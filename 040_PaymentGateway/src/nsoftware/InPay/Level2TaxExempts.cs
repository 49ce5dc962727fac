namespace nsoftware.InPay {
  /// <summary>Level 2 tax exemption status.</summary>
  public enum Level2TaxExempts {
    teNotProvided = 0,
  }
}
