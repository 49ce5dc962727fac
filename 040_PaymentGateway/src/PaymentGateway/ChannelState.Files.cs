using System;
using System.Globalization;

namespace PaymentGateway {
  internal partial class ChannelState {
    private string charsetName;

    /// <summary>The sync object (the component's SyncRoot) engine actions lock on.</summary>
    protected internal object v {
      get { return l(); }
    }

    protected internal object ResponseBuffer {
      get { return l(); }
    }

    /// <summary>Sets the charset text is decoded with (an XML encoding declaration sets it).</summary>
    public void b(string charset) {
      charsetName = charset;
    }

    /// <summary>Compares two strings ordinally: 0 when equal.</summary>
    public int b(string first, string second) {
      return string.CompareOrdinal(first, second);
    }

    // The names the Level2, Level3, Check21 and Achconverter components call these by.
    public object GetSyncRoot() { return l(); }
    public void SetSyncRoot(object value) { p(value); }
    public string GetCharset() { return g(); }
    public void ReportError(CodedException error) { w(error); }
    public string Config(string configurationString) { return Q(configurationString); }
    public static bool IsActive() { return E(); }
    public static bool IsLicensed() { return E(); }
    /// <summary>Whether the licence checks run (always: no host is exempt).</summary>
    public static bool IsLicensingEnabled() { return !E(); }

    /// <summary>Parses a whole number from text.</summary>
    public int H(string text) {
      return int.Parse(text.Trim(), CultureInfo.InvariantCulture);
    }
  }
}
