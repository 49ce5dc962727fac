using System;
using System.IO;
using System.Net.Security;
using System.Net.Sockets;

namespace PaymentGateway {
  /// <summary>
  /// A client connection over TCP, with TLS through the platform's SslStream. Data read from the
  /// connection is handed to HandleData: split at the end-of-line delimiter (Lh) when one is set,
  /// otherwise in the chunks that arrive; the end of the connection is reported as a complete
  /// empty chunk.
  /// </summary>
  internal partial class ChannelBase : ITimeoutProvider {
    private TcpClient client;
    private Stream stream;
    private int sslStartMode = 0;
    private byte[] lineEnd = ChannelState.O;
    private byte[] pending = ChannelState.O;
    private bool waiting = false;
    private bool closeStreams = true;
    private bool lingering = true;
    private string remoteHost = "";
    private int remotePort = 0;
    private string localHost = "";
    private int localPort = 0;

    /// <summary>Whether this channel may use TLS at all.</summary>
    protected internal bool qt = false;

    /// <summary>The TLS start mode in effect for the connection (jI resolves automatic).</summary>
    protected internal int qj = 0;

    /// <summary>Set once the transfer has completed.</summary>
    protected internal int qh = 0;

    public ChannelBase(object eventSink, Socket socket, object owner) : base(owner) {
      if (socket != null) {
        client = new TcpClient();
        client.Client = socket;
        stream = client.GetStream();
      }
    }

    public ChannelBase(object eventSink, object owner) : this(eventSink, null, owner) {
    }

    /// <summary>Sets the owner's sync object (SyncRoot).</summary>
    public void N(object value) {
      p(value);
    }

    /// <summary>Whether the connection is closed gracefully (linger) on disconnect.</summary>
    public void J(bool value) {
      lingering = value;
    }

    /// <summary>Ends the connection and forgets what was read but not handled.</summary>
    public void J(bool graceful, bool clearPending) {
      LO(graceful);
      if (clearPending) pending = ChannelState.O;
    }

    /// <summary>Whether local streams are closed when a transfer ends.</summary>
    public bool W() {
      return closeStreams;
    }

    /// <summary>The TLS start mode: 0 automatic (see jI), 1 implicit, 2 explicit (started later
    /// by the protocol), 3 none.</summary>
    public void T(int mode) {
      sslStartMode = mode;
    }

    public int GetSslStartMode() {
      return sslStartMode;
    }

    /// <summary>The TLS start mode as set.</summary>
    public virtual int Z() {
      return sslStartMode;
    }

    /// <summary>The end-of-line delimiter incoming data is split at (empty: not split).</summary>
    public void Lh(byte[] delimiter) {
      lineEnd = delimiter ?? ChannelState.O;
    }

    public byte[] Jl() {
      return lineEnd;
    }

    /// <summary>Whether the caller is waiting for incoming data.</summary>
    public void Lm(bool value) {
      waiting = value;
    }

    /// <summary>Whether the connection is open.</summary>
    public bool Je() {
      return client != null && stream != null;
    }

    /// <summary>The local address and port connections are made from ("" and 0: any).</summary>
    public virtual string GetLocalHost() {
      return localHost;
    }

    public virtual void SetLocalHost(string value) {
      localHost = BufferUtil.T(value);
    }

    public virtual int GetLocalPort() {
      return localPort;
    }

    public virtual void SetLocalPort(int value) {
      if (value < 0 || value > 65535) throw new CodedException(101, "Invalid port.");
      localPort = value;
    }

    /// <summary>Connects to host:port, with TLS at once when the start mode asks for it.</summary>
    public virtual void C(string host, int port) {
      if (Je()) LO(false);
      remoteHost = host;
      remotePort = port;
      jI();
      try {
        client = localHost.Length > 0 || localPort > 0
          ? new TcpClient(new System.Net.IPEndPoint(localHost.Length > 0 ? System.Net.IPAddress.Parse(localHost) : System.Net.IPAddress.Any, localPort))
          : new TcpClient();
        client.ReceiveTimeout = GetTimeout() * 1000;
        client.SendTimeout = GetTimeout() * 1000;
        client.Connect(host, port);
        stream = client.GetStream();
        if (qt && qj == 1) {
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
      m(0, "Connected to " + host + ":" + port + ".");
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
    public void F(byte[] data) {
      h(data, 0, data.Length, 1);
    }

    /// <summary>Sends count bytes of data from offset.</summary>
    public virtual void h(byte[] data, int offset, int count, int mode) {
      if (!Je()) throw new CodedException(107, "Not connected.");
      try {
        stream.Write(data, offset, count);
        stream.Flush();
      } catch (IOException ex) {
        CloseSocket();
        throw new CodedException(301, ex.Message);
      }
    }

    /// <summary>Restarts the idle timer of the connection.</summary>
    public override void jm(int seconds) {
      if (client != null) client.ReceiveTimeout = (seconds > 0 ? seconds : GetTimeout()) * 1000;
    }

    /// <summary>Reads what arrives next (waiting up to the timeout) and hands it on.</summary>
    public override void iU() {
      if (!Je()) {
        base.iU();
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
          pending = ChannelState.O;
          HandleData(rest, false);
        }
        HandleData(ChannelState.O, true);
        B(0, "Disconnected.");
        return;
      }
      byte[] data = BufferUtil.E(chunk, 0, count);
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
        HandleData(BufferUtil.E(all, start, index - start), true);
        start = index + lineEnd.Length;
      }
      pending = BufferUtil.E(all, start, all.Length - start);
    }

    /// <summary>Ends the connection.</summary>
    public virtual void LO(bool graceful) {
      if (!Je()) return;
      CloseSocket();
      B(0, "Disconnected.");
    }

    /// <summary>Interrupts the current action by closing the connection.</summary>
    public void jX() {
      LO(false);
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
    public int Jh() {
      return remotePort;
    }

    /// <summary>Ends the transfer.</summary>
    public void Jg() {
      waiting = false;
    }

    /// <summary>Resolves the automatic TLS start mode: implicit TLS on port 443, none
    /// elsewhere (protocols with their own default port override this).</summary>
    internal virtual void jI() {
      qj = Z();
      if (qj == 0) qj = Jh() == 443 ? 1 : 3;
    }

    public virtual void HandleData(byte[] data, bool complete) {
    }

    public virtual void OnReceived(int count, byte[] data) {
    }

    // What a TcpConnection (EventRelayConnection) reports to the channel that owns it.

    /// <summary>A chunk of received data (complete: a whole line / the end).</summary>
    public void E(byte[] data, bool complete) {
      HandleData(data, complete);
    }

    /// <summary>Data arrived on the socket.</summary>
    public void v(int count, byte[] data) {
      OnReceived(count, data);
    }

    /// <summary>The connection failed: the error is kept and thrown by the next wait step.</summary>
    public void Nj(CodedException error) {
      if (error != null) S = error;
    }

    /// <summary>A socket error while connected: kept like a failure.</summary>
    public void NK(CodedException error) {
      Nj(error);
    }

    /// <summary>The connection was closed (error: why, or null).</summary>
    public void Ng(CodedException error) {
      if (error != null) B(error.ErrorCode(), error.Message);
      else B(0, "Disconnected.");
    }

    /// <summary>The remote host ended the connection.</summary>
    public void Ny() {
      B(0, "Disconnected.");
    }

    // What a SecureChannel (TLS layer) reports to the channel it runs on.

    /// <summary>The secure channel failed: the error is kept like a connection failure.</summary>
    public void Ni(CodedException error) {
      Nj(error);
    }

    /// <summary>The secure channel was closed: the connection ends.</summary>
    public void JR() {
      LO(true);
    }

    /// <summary>Connected / status notice.</summary>
    public virtual void m(int code, string text) {
    }

    /// <summary>Disconnected notice.</summary>
    public virtual void B(int code, string text) {
    }

    public override void Dispose() {
      CloseSocket();
      base.Dispose();
    }
  }
}
