using System;

namespace PaymentGateway {
  /// <summary>Platform facts the certificate stores use.</summary>
  internal partial class ChannelState {
    /// <summary>Whether the Windows certificate stores (crypt32) are there: only on Windows.</summary>
    public static bool UseNativeStore => Environment.OSVersion.Platform == PlatformID.Win32NT;

    /// <summary>Whether the macOS trust services are there.</summary>
    public static bool IsMacOS => Environment.OSVersion.Platform == PlatformID.MacOSX;

    /// <summary>The error that ended the current action (for example inside a native callback), if any.</summary>
    internal CodedException currentError;

    /// <summary>Throws the error kept in currentError, if any, and clears it.</summary>
    protected internal void ThrowPendingError() {
      Exception error = currentError;
      currentError = null;
      if (error != null) throw error;
    }
  }
}
