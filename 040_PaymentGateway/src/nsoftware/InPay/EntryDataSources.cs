namespace nsoftware.InPay {
  /// <summary>How card data was entered.</summary>
  public enum EntryDataSources {
    edsTrack1 = 0,
  }
}
