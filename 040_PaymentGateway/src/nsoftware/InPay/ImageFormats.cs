namespace nsoftware.InPay {
  /// <summary>Check image formats.</summary>
  public enum ImageFormats {
    ifTIFF = 0,
  }
}
