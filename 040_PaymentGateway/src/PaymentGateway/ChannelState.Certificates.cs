using System;

namespace PaymentGateway {
  /// <summary>Platform facts the certificate stores use.</summary>
  internal partial class ChannelState {
    public static byte[] EmptyBytes => O;

    /// <summary>Whether the Windows certificate stores (crypt32) are there: only on Windows.</summary>
    public static bool jo => Environment.OSVersion.Platform == PlatformID.Win32NT;

    public static bool UseNativeStore => jo;

    /// <summary>Whether the macOS trust services are there.</summary>
    public static bool N => Environment.OSVersion.Platform == PlatformID.MacOSX;

    /// <summary>The error that ended the current action (for example inside a native callback), if any.</summary>
    internal CodedException S;

    /// <summary>Throws the error kept in S, if any, and clears it.</summary>
    protected internal void h() {
      Exception error = S;
      S = null;
      if (error != null) throw error;
    }
  }
}
