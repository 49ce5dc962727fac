using System;
using System.Globalization;

namespace PaymentGateway {
  internal partial class ChannelState {
    private string charsetName;

    /// <summary>The sync object (the component's SyncRoot) engine actions lock on.</summary>
    protected internal object SyncObject {
      get { return GetSyncRoot(); }
    }

    protected internal object ResponseBuffer {
      get { return GetSyncRoot(); }
    }

    /// <summary>Sets the charset text is decoded with (an XML encoding declaration sets it).</summary>
    public void SetCharset(string charset) {
      charsetName = charset;
    }

    /// <summary>Compares two strings ordinally: 0 when equal.</summary>
    public int CompareOrdinal(string first, string second) {
      return string.CompareOrdinal(first, second);
    }

    // The names the Level2, Level3, Check21 and Achconverter components call these by.
    public static bool IsActive() { return E(); }
    public static bool IsLicensed() { return E(); }
    /// <summary>Whether the licence checks run (always: no host is exempt).</summary>
    public static bool IsLicensingEnabled() { return !E(); }

    /// <summary>Parses a whole number from text.</summary>
    public int ParseNumber(string text) {
      return int.Parse(text.Trim(), CultureInfo.InvariantCulture);
    }
  }
}
