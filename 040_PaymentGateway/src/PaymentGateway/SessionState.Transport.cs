/*
 * Adds a SessionState constructor that stores the given session identifier and server random
 * arrays by reference, without copying them.
 */
namespace PaymentGateway {
  internal sealed partial class SessionState {
    /// <summary>The TLS session this state resumes (TlsHandshakeContext.CreateSecurityParameters).</summary>
    public byte[] SessionId;
    public byte[] ServerRandom;

    /// <summary>
    /// The chained this() call runs first, then both fields are set.
    /// </summary>
    internal SessionState(byte[] sessionId, byte[] serverRandom) : this() {
      SessionId = sessionId;
      ServerRandom = serverRandom;
    }
  }
}
