namespace PaymentGateway {
  /// <summary>Facts about the running system.</summary>
  internal static class Platform {
    internal static readonly byte[] EmptyBytes = ChannelState.O;

    /// <summary>The operating system's major version number.</summary>
    internal static int H() {
      return System.Environment.OSVersion.Version.Major;
    }
  }
}
