namespace PaymentGateway {
  internal abstract partial class ITimeoutProvider {
    private int timeoutSeconds = 60;

    /// <summary>The timeout in seconds (0 waits without limit); components show it as
    /// Timeout.</summary>
    public int GetTimeout() {
      return timeoutSeconds;
    }

    public void SetTimeoutSeconds(int seconds) {
      if (seconds < 0) throw new CodedException(101, "Invalid timeout value.");
      timeoutSeconds = seconds;
    }

    /// <summary>The thread that delivers the owner's events (null: any thread may);
    /// BufferedSocketBase hands data on only from it.</summary>
    protected internal System.Threading.Thread eventThread = null;

    private readonly string uiCultureName = System.Threading.Thread.CurrentThread.CurrentUICulture.Name;
    private readonly string cultureName = System.Threading.Thread.CurrentThread.CurrentCulture.Name;

    /// <summary>One wait step of a blocking call: throws the error kept in currentError, else waits a
    /// short while for the socket threads to pulse the sync object.</summary>
    public virtual void WaitStep() {
      ThrowPendingError();
      lock (SyncObject) {
        RuntimeHelper.WaitOn(SyncObject, 10);
      }
    }

    /// <summary>Forgets the error kept in currentError (before a host lookup).</summary>
    public void ClearPendingError() {
      currentError = null;
    }

    /// <summary>Restarts the idle timer (seconds; 0 = the timeout).</summary>
    public virtual void RestartIdleTimer(int seconds) {
    }

    /// <summary>Data sent (direction 0) or received (1) on the socket.</summary>
    public virtual void OnSocketData(int direction, byte[] data, int offset, int count) {
    }

    /// <summary>count bytes of received data were handed on (0 when the connection failed).</summary>
    public virtual void OnDataDelivered(int count) {
    }

    /// <summary>The UI culture name of the thread that made the owner (socket threads take it).</summary>
    public string GetUICultureName() {
      return uiCultureName;
    }

    /// <summary>The formatting culture name of the thread that made the owner.</summary>
    public string GetCultureName() {
      return cultureName;
    }
  }
}
