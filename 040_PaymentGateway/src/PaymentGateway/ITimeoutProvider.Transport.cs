namespace PaymentGateway {
  internal abstract partial class ITimeoutProvider {
    private int timeoutSeconds = 60;

    /// <summary>The timeout in seconds (0 waits without limit); components show it as
    /// Timeout.</summary>
    public int W() {
      return timeoutSeconds;
    }

    public int GetTimeout() {
      return timeoutSeconds;
    }

    public void jS(int seconds) {
      if (seconds < 0) throw new CodedException(101, "Invalid timeout value.");
      timeoutSeconds = seconds;
    }
  }
}
