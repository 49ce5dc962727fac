namespace PaymentGateway {
  /// <summary>Facts about the running system.</summary>
  internal static class Platform {
    internal static readonly byte[] EmptyBytes = ChannelState.EmptyBytes;

    /// <summary>The operating system's major version number.</summary>
    internal static int GetOsMajorVersion() {
      return System.Environment.OSVersion.Version.Major;
    }
  }
}
