using System;
using System.IO;
using System.Net.Security;
using System.Net.Sockets;

namespace PaymentGateway {
  /// <summary>
  /// A client connection over TCP, with TLS through the platform's SslStream. Data read from the
  /// connection is handed to HandleData: split at the end-of-line delimiter (SetLineEnd) when one is set,
  /// otherwise in the chunks that arrive; the end of the connection is reported as a complete
  /// empty chunk.
  /// </summary>
  internal partial class ChannelBase : ITimeoutProvider {
    private TcpClient client;
    private Stream stream;
    private int sslStartMode = 0;
    private byte[] lineEnd = ChannelState.EmptyBytes;
    private byte[] pending = ChannelState.EmptyBytes;
    private bool waiting = false;
    private bool closeStreams = true;
    private bool lingering = true;
    private string remoteHost = "";
    private int remotePort = 0;
    private string localHost = "";
    private int localPort = 0;

    /// <summary>Whether this channel may use TLS at all.</summary>
    protected internal bool sslEnabled = false;

    /// <summary>The TLS start mode in effect for the connection (ResolveSslStartMode resolves automatic).</summary>
    protected internal int effectiveSslStartMode = 0;

    /// <summary>Set once the transfer has completed.</summary>
    protected internal int completionState = 0;

    public ChannelBase(object eventSink, Socket socket, object owner) : base(owner) {
      if (socket != null) {
        client = new TcpClient();
        client.Client = socket;
        stream = client.GetStream();
      }
    }

    public ChannelBase(object eventSink, object owner) : this(eventSink, null, owner) {
    }

    /// <summary>Whether the connection is closed gracefully (linger) on disconnect.</summary>
    public void SetLingering(bool value) {
      lingering = value;
    }

    /// <summary>Ends the connection and forgets what was read but not handled.</summary>
    public void DisconnectAndClear(bool graceful, bool clearPending) {
      Disconnect(graceful);
      if (clearPending) pending = ChannelState.EmptyBytes;
    }

    /// <summary>Whether local streams are closed when a transfer ends.</summary>
    public bool GetCloseStreams() {
      return closeStreams;
    }

    /// <summary>The TLS start mode: 0 automatic (see ResolveSslStartMode), 1 implicit, 2 explicit (started later
    /// by the protocol), 3 none.</summary>
    public void SetSslStartMode(int mode) {
      sslStartMode = mode;
    }

    public int GetSslStartMode() {
      return sslStartMode;
    }

    /// <summary>The end-of-line delimiter incoming data is split at (empty: not split).</summary>
    public void SetLineEnd(byte[] delimiter) {
      lineEnd = delimiter ?? ChannelState.EmptyBytes;
    }

    public byte[] GetLineEnd() {
      return lineEnd;
    }

    /// <summary>Whether the caller is waiting for incoming data.</summary>
    public void SetWaiting(bool value) {
      waiting = value;
    }

    /// <summary>Whether the connection is open.</summary>
    public bool IsConnected() {
      return client != null && stream != null;
    }

    /// <summary>The local address and port connections are made from ("" and 0: any).</summary>
    public virtual string GetLocalHost() {
      return localHost;
    }

    public virtual void SetLocalHost(string value) {
      localHost = BufferUtil.NullToEmpty(value);
    }

    public virtual int GetLocalPort() {
      return localPort;
    }

    public virtual void SetLocalPort(int value) {
      if (value < 0 || value > 65535) throw new CodedException(101, "Invalid port.");
      localPort = value;
    }

    /// <summary>Connects to host:port, with TLS at once when the start mode asks for it.</summary>
    public virtual void Connect(string host, int port) {
      if (IsConnected()) Disconnect(false);
      remoteHost = host;
      remotePort = port;
      ResolveSslStartMode();
      try {
        client = localHost.Length > 0 || localPort > 0
          ? new TcpClient(new System.Net.IPEndPoint(localHost.Length > 0 ? System.Net.IPAddress.Parse(localHost) : System.Net.IPAddress.Any, localPort))
          : new TcpClient();
        client.ReceiveTimeout = GetTimeout() * 1000;
        client.SendTimeout = GetTimeout() * 1000;
        client.Connect(host, port);
        stream = client.GetStream();
        if (sslEnabled && effectiveSslStartMode == 1) {
          SslStream tls = new SslStream(stream, false, delegate (object sender, System.Security.Cryptography.X509Certificates.X509Certificate certificate, System.Security.Cryptography.X509Certificates.X509Chain chain, SslPolicyErrors errors) {
            return AcceptServerCertificate(certificate, errors);
          });
          try {
            tls.AuthenticateAsClient(remoteHost, ClientCertificates(), System.Security.Authentication.SslProtocols.Tls12 | System.Security.Authentication.SslProtocols.Tls11 | System.Security.Authentication.SslProtocols.Tls, false);
          } catch (System.Security.Authentication.AuthenticationException ex) {
            throw new CodedException(270, "SSL negotiation failed: " + ex.Message);
          }
          stream = tls;
        }
      } catch (SocketException ex) {
        CloseSocket();
        throw new CodedException(ex.ErrorCode, ex.Message);
      } catch (IOException ex) {
        CloseSocket();
        throw new CodedException(301, ex.Message);
      }
      FireConnected(0, "Connected to " + host + ":" + port + ".");
    }

    /// <summary>Records the server certificate and may accept one the platform rejects
    /// (ChannelBase.Certificates.cs: SSLAcceptServerCert).</summary>
    partial void CheckServerCertificate(System.Security.Cryptography.X509Certificates.X509Certificate certificate, SslPolicyErrors errors, ref bool accepted);

    /// <summary>Adds the client certificate (SSLCert), if one is set.</summary>
    partial void CollectClientCertificates(System.Security.Cryptography.X509Certificates.X509CertificateCollection certificates);

    /// <summary>Whether the server certificate is accepted: a valid one, or the one set to be
    /// accepted.</summary>
    protected internal bool AcceptServerCertificate(System.Security.Cryptography.X509Certificates.X509Certificate certificate, SslPolicyErrors errors) {
      bool accepted = errors == SslPolicyErrors.None;
      CheckServerCertificate(certificate, errors, ref accepted);
      return accepted;
    }

    /// <summary>The client certificates to offer in the TLS handshake.</summary>
    protected internal System.Security.Cryptography.X509Certificates.X509CertificateCollection ClientCertificates() {
      System.Security.Cryptography.X509Certificates.X509CertificateCollection certificates = new System.Security.Cryptography.X509Certificates.X509CertificateCollection();
      CollectClientCertificates(certificates);
      return certificates;
    }

    /// <summary>Sends all of data.</summary>
    public void SendAll(byte[] data) {
      SendRange(data, 0, data.Length, 1);
    }

    /// <summary>Sends count bytes of data from offset.</summary>
    public virtual void SendRange(byte[] data, int offset, int count, int mode) {
      if (!IsConnected()) throw new CodedException(107, "Not connected.");
      try {
        stream.Write(data, offset, count);
        stream.Flush();
      } catch (IOException ex) {
        CloseSocket();
        throw new CodedException(301, ex.Message);
      }
    }

    /// <summary>Restarts the idle timer of the connection.</summary>
    public override void RestartIdleTimer(int seconds) {
      if (client != null) client.ReceiveTimeout = (seconds > 0 ? seconds : GetTimeout()) * 1000;
    }

    /// <summary>Reads what arrives next (waiting up to the timeout) and hands it on.</summary>
    public override void WaitStep() {
      if (!IsConnected()) {
        base.WaitStep();
        return;
      }
      byte[] chunk = new byte[16384];
      int count;
      try {
        count = stream.Read(chunk, 0, chunk.Length);
      } catch (IOException ex) {
        CloseSocket();
        throw new CodedException(301, "Timeout or read error: " + ex.Message);
      }
      if (count <= 0) {
        CloseSocket();
        if (pending.Length > 0) {
          byte[] rest = pending;
          pending = ChannelState.EmptyBytes;
          HandleData(rest, false);
        }
        HandleData(ChannelState.EmptyBytes, true);
        FireDisconnected(0, "Disconnected.");
        return;
      }
      byte[] data = BufferUtil.CopyRange(chunk, 0, count);
      OnReceived(count, data);
      if (lineEnd.Length == 0) {
        HandleData(data, false);
        return;
      }
      byte[] all = new byte[pending.Length + count];
      Array.Copy(pending, all, pending.Length);
      Array.Copy(data, 0, all, pending.Length, count);
      int start = 0;
      int index;
      while ((index = ByteArrayBuilder.FindFirst(all, lineEnd, start, all.Length)) >= 0) {
        HandleData(BufferUtil.CopyRange(all, start, index - start), true);
        start = index + lineEnd.Length;
      }
      pending = BufferUtil.CopyRange(all, start, all.Length - start);
    }

    /// <summary>Ends the connection.</summary>
    public virtual void Disconnect(bool graceful) {
      if (!IsConnected()) return;
      CloseSocket();
      FireDisconnected(0, "Disconnected.");
    }

    /// <summary>Interrupts the current action by closing the connection.</summary>
    public void InterruptConnection() {
      Disconnect(false);
    }

    private void CloseSocket() {
      try {
        if (stream != null) stream.Close();
        if (client != null) {
          if (!lingering) client.LingerState = new System.Net.Sockets.LingerOption(true, 0);
          client.Close();
        }
      } catch (Exception) {
      }
      stream = null;
      client = null;
    }

    /// <summary>The remote port.</summary>
    public int GetRemotePort() {
      return remotePort;
    }

    /// <summary>Ends the transfer.</summary>
    public void EndTransfer() {
      waiting = false;
    }

    /// <summary>Resolves the automatic TLS start mode: implicit TLS on port 443, none
    /// elsewhere (protocols with their own default port override this).</summary>
    internal virtual void ResolveSslStartMode() {
      effectiveSslStartMode = GetSslStartMode();
      if (effectiveSslStartMode == 0) effectiveSslStartMode = GetRemotePort() == 443 ? 1 : 3;
    }

    public virtual void HandleData(byte[] data, bool complete) {
    }

    public virtual void OnReceived(int count, byte[] data) {
    }

    // What a TcpConnection (EventRelayConnection) reports to the channel that owns it.

    /// <summary>The connection failed: the error is kept and thrown by the next wait step.</summary>
    public void OnConnectFailed(CodedException error) {
      if (error != null) currentError = error;
    }

    /// <summary>A socket error while connected: kept like a failure.</summary>
    public void OnSocketError(CodedException error) {
      OnConnectFailed(error);
    }

    /// <summary>The connection was closed (error: why, or null).</summary>
    public void OnConnectionClosed(CodedException error) {
      if (error != null) FireDisconnected(error.ErrorCode(), error.Message);
      else FireDisconnected(0, "Disconnected.");
    }

    /// <summary>The remote host ended the connection.</summary>
    public void OnRemoteClosed() {
      FireDisconnected(0, "Disconnected.");
    }

    // What a SecureChannel (TLS layer) reports to the channel it runs on.

    /// <summary>The secure channel failed: the error is kept like a connection failure.</summary>
    public void OnSecureChannelError(CodedException error) {
      OnConnectFailed(error);
    }

    /// <summary>The secure channel was closed: the connection ends.</summary>
    public void OnSecureChannelClosed() {
      Disconnect(true);
    }

    /// <summary>Connected / status notice.</summary>
    public virtual void FireConnected(int code, string text) {
    }

    /// <summary>Disconnected notice.</summary>
    public virtual void FireDisconnected(int code, string text) {
    }

    public override void Dispose() {
      CloseSocket();
      base.Dispose();
    }
  }
}
