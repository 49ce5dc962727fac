/*
 * Wraps a byte stream in an SSL/TLS session through native security-context calls, acting as
 * client or server. SetReader starts each session: it acquires or reuses credentials, resets the
 * 64 KiB receive buffer and, for a client, sends the first handshake token. Bytes from the network
 * arrive through WriteStream, which appends them to recvBuf and repeats handleHandshake until the
 * context completes, then handleSecure to decrypt records, and passes plaintext to the
 * IStreamReader owner. Outgoing data goes through WriteStreamAt, which encrypts it in packet-sized
 * chunks once the handshake has set encrypting. Progress and certificate results go to the
 * IStatusEvents2 object, which SetReader calls without a null check when it acquires credentials
 * or starts a client, so SetEvents should come first.
 */
namespace PaymentGateway {
    using System;
    using System.Net.Sockets;
    using PaymentGateway;

    /// <summary>
    ///   Manages SSL Communications.
    /// </summary>
    internal sealed class SecureChannel : ITimeoutProvider, IStreamSink {
        /// <summary>
        /// Fields determining OS version.
        /// </summary>
        private static bool isWindowsXP;   //true on Windows XP
        /// <summary>
        /// Starts false in the static constructor; together with isWindowsXP it turns on the
        /// close-alert probe in handleSecure.
        /// </summary>
        private static bool forceCloseAlertCheck;  //forces the close alert check after decryption
        private static bool alpnSupported;   //true on Windows 8.1/Windows Server 2012 or later
        /// <summary>
        /// Runs once per process before first use; if the native version query throws, the
        /// exception is swallowed and alpnSupported stays false, so handleFirst drops ALPN with a
        /// warning.
        /// </summary>
        static SecureChannel() {
            // determine the OS type
            isWindowsXP = false;
            forceCloseAlertCheck = false;
            alpnSupported = false;
            // OSVersion decides only the XP flag; the ALPN flag comes from the native query below.
            Version w = System.Environment.OSVersion.Version;  //The version of the operating system
            isWindowsXP = (w.Major == 5 && w.Minor == 1);
            try {
                // The native call packs the major version in the high 16 bits and the minor in the
                // low 16, e.g. 0x00060003 gives Major 6 and Minor 3.
                int winversion = nsoftware.Sys.Internal.Public.RtlLib.GetWin32NTVersion();
                int Minor = winversion & 0xFFFF;
                int Major = winversion >> 16;
                // Version 6.3 passes, 6.2 fails because Minor 2 is below 3, and 10.0 passes
                // through Major > 6.
                alpnSupported = (Major > 6) || ((Major == 6) && (Minor >= 3));
            }
            catch (Exception) { }
        }

        // SSL Stuff
        private bool secured = false;        //has the handshake completed
        /// <summary>
        /// Set together with secured when the handshake ends, but handleClose clears it on its own,
        /// so once the close token has gone out later handleClose calls return at once.
        /// </summary>
        private bool encrypting = false;     //is outgoing data encrypted
        /// <summary>
        /// Set by handleSecure on the remote close; once the buffer drains, ReadStream and
        /// handleReceived report end of stream to the owner.
        /// </summary>
        private bool remoteClosed = false;   //has the remote end signaled the end of the session
        /// <summary>
        /// While true, WriteStreamAt refuses writes and received bytes go to handleHandshake
        /// instead of handleSecure.
        /// </summary>
        private bool negotiating = false;    //is a handshake in progress
        private bool isClient = true;        //client or server?
        /// <summary>
        /// Set by handleSecure when renegotiation is requested and enabled; a server switches back
        /// to negotiating inside the receive loop, a client restarts through handleFirst after the
        /// loop.
        /// </summary>
        private bool needHandshake = false;  //has the remote end requested a renegotiation
        private bool reuseCredentials = false;  //reuse the credentials of a previous connection
        private bool validateCert = true;     //validate the peer cert?
        private bool requireRevocationCheck = false;
        private bool includeFullChain = false;  //report the whole certificate chain
        private bool renegotiationEnabled = true;
        private int credentialOptions = 0;
        private int protocol = 0;     //enabled SSL/TLS versions
        private int verification = 0;    //certificate chain policy checking
        /// <summary>
        /// In secure mode recvBuf[0..recvBufLen) holds decrypted plaintext waiting for delivery and
        /// recvBuf[recvBufLen..bufPos) holds received bytes not yet decrypted; in plain mode only
        /// bufPos counts.
        /// </summary>
        private int recvBufLen = 0;		// length of decrypted data in the recv buffer
        /// <summary>
        /// WriteStream appends at bufPos, so bufPos plus the incoming count must stay within the
        /// 65536-byte buffer, otherwise Array.Copy throws.
        /// </summary>
        private int bufPos = 0;    // length of data in the recv buffer
        /// <summary>
        /// These three are filled by initStreamSizes after the handshake; WriteStreamAt lays each
        /// record out in encBuf as header, payload and trailer using them.
        /// </summary>
        private int cbPrefixLen = 0;                    //header length
        private int cbMaxEncryptPacket = 0;             //maximum packet length to encrypt
        private int cbSuffixLen = 0;                    //trailer length
        /// <summary>
        /// Passed unchanged to the chain-building call in verifyCertificate.
        /// </summary>
        private int chainFlags = 0;
        private string certStore = "";
        private string hostName = "";  //hostname used for SSL negotiation
        private string certSubject = "";
        private string alpnProtos = "";  //application layer protocols

        /// <summary>
        /// Allocated fresh by SetReader; until then it is null.
        /// </summary>
        private byte[] recvBuf = null;  // recv buffer
        /// <summary>
        /// Allocated by initStreamSizes, sized to hold one full encrypted record.
        /// </summary>
        private byte[] encBuf = null;  // encryption buffer
        //process variables
        private object elock = new object();  // lock for accessing encryption buffer
        private object rlock = new object();  // lock for accessing recv buffer

        /// <summary>
        /// Credential handle kept across SetReader calls and exposed through GetSource and
        /// SetState, so another channel can reuse it when reuseCredentials is on.
        /// </summary>
        private SecurityCredentials SSLcore = null;
        /// <summary>
        /// Created by the first InitalizeSecurityContext or GetSecurityContext call and updated by
        /// ref on each later handshake step; deleteContext frees it.
        /// </summary>
        private nsoftware.Sys.Internal.Public.SecHandle ctx = null;
        private Certificate2 certificate = null;
        /// <summary>
        /// Receives outgoing tokens and records through ReadBlock and delivered plaintext through
        /// ReadBytes; SetReader replaces it for each session.
        /// </summary>
        private IStreamReader owner = null;
        /// <summary>
        /// Receives status text and the certificate event; when it is a ChannelBase or ChannelState
        /// it also gets close, error and completion callbacks.
        /// </summary>
        private IStatusEvents2 elementOwner = null;

        /// <summary>
        /// Only stores settings; no native resources are acquired until SetReader.
        /// </summary>
        public SecureChannel(bool isClient, bool requireRevocationCheck, int credentialOptions, string certSubject, int verification, bool reuseCredentials, int chainFlags, bool includeFullChain) : base(new object()) {
            this.isClient = isClient;
            this.requireRevocationCheck = requireRevocationCheck;
            this.credentialOptions = credentialOptions;
            this.certSubject = certSubject;
            this.verification = verification;
            this.reuseCredentials = reuseCredentials;
            this.chainFlags = chainFlags;
            this.includeFullChain = includeFullChain;
        }

        /// <summary>
        /// Releases the native context when the object is collected; exceptions are swallowed
        /// because one escaping a finalizer would end the process.
        /// </summary>
        ~SecureChannel() {
            try {
                deleteContext();
            }
            catch { }
        }

        /// <summary>
        /// The store name is used only when credentials are acquired or compared, so a change takes
        /// effect at the next SetReader.
        /// </summary>
        public void SetName(string name) {
            certStore = name;
        }
        /// <summary>
        /// Sets current hostname used for SSL negotiation.
        /// </summary>
		public void SetPath(string path) {
            // Used as the target name in every client context call and, on the client, as the name
            // checked by the certificate policy in verifyCertificate.
            hostName = path;
        }
        public void SetFlagA(bool flag) {
            // A client always checks the server certificate; a server checks a client certificate
            // only when this is true. The value is also part of the credential match in SetReader.
            validateCert = flag;
        }
		public void SetOptions(Certificate2 cert) {
            // A null certificate is passed to credential acquisition as IntPtr.Zero.
            certificate = cert;
        }
		public object GetSource() {
            // Returns the credential object so a later channel can take it through SetState.
            return SSLcore;
        }
		public void SetState(object state) {
            // The cast throws InvalidCastException for any non-null object that is not
            // SecurityCredentials; the value is reused only if SetReader finds it matches the
            // current settings.
            SSLcore = (SecurityCredentials)state;
        }
		public void SetLimit(int limit) {
            // Bitmask of enabled versions, passed to credential acquisition and described by
            // printProtocol.
            protocol = limit;
        }
		public void SetHandler(ConnectionOptions options) {
        }
		public void SetEvents(IStatusEvents2 events) {
            // Several paths call this object without a null check, so it should be set before
            // SetReader.
            elementOwner = events;
        }
		public void SetFlagB(bool flag) {
            // Reuse happens only when this is set and SSLcore, from SetState or a previous
            // SetReader, matches every current setting.
            reuseCredentials = flag;
        }
		public void SetFlagC(bool flag) {
            // Read by verifyCertificate to choose between the whole chain and the peer certificate
            // alone.
            includeFullChain = flag;
        }
		public void SetFlagD(bool flag) {
            // When false, handleSecure answers a renegotiation request with an alert, and any
            // decrypt failure also closes the channel before the error is thrown.
            renegotiationEnabled = flag;
        }
		public object GetTarget() {
            return ctx;
        }
		public void SetApplicationProtocols(string protocols) {
            // Comma-separated names, turned into the ALPN extension by buildAlpnExtension when
            // handleFirst runs.
            alpnProtos = protocols;
        }
		/// <summary>
		/// Resets all session state and starts a new session on the given reader; calling it again
		/// begins a fresh handshake, keeping the credentials only if they still match.
		/// </summary>
		public void SetReader(IStreamReader reader) {
            owner = reader;
            // A fresh 64 KiB buffer, so bytes left from a previous session are discarded.
            recvBuf = new byte[65536];
            bufPos = 0;
            recvBufLen = 0;
            remoteClosed = false;
            secured = encrypting = false;
            // Set before any data can arrive, so WriteStream routes the first bytes to
            // handleHandshake and WriteStreamAt rejects early writes.
            negotiating = true;

            IntPtr certhandle;  // handle to the cert store
            nsoftware.Sys.Internal.Public.SecHandle tptr_ctx;

            try {
                // Get the handle for the certificate store, if any
                certhandle = (certificate == null) ? IntPtr.Zero : certificate.GetHandle();

                // See if we have a pre-built security context
                if (reuseCredentials && (SSLcore != null)) {
                    // Validate that the context is correct
                    if (!SSLcore.MatchesConfiguration(protocol, isClient, validateCert, requireRevocationCheck, credentialOptions, certStore, certSubject, certhandle)) {
                        // A mismatch on any setting (protocol, role, validation, revocation,
                        // options, store, subject or certificate) disposes the cached credentials
                        // so they are acquired again below.
                        SSLcore.Dispose();
                        SSLcore = null;
                    }
                }
                // Reached when reuse is off, nothing was cached, or the cache was just dropped;
                // any remaining old credentials are disposed before new ones are acquired.
                if (!(reuseCredentials && (SSLcore != null))) {
                    try {
                        tptr_ctx = null;
                        if (SSLcore != null) {
                            SSLcore.Dispose();
                            SSLcore = null;
                        }
                        tptr_ctx = nsoftware.Sys.Internal.Public.CertLib.AcquireCredentials(protocol, isClient, validateCert, requireRevocationCheck, credentialOptions, certStore, certSubject, certhandle, null);
                        // Configure records the settings the credentials were made with, which
                        // MatchesConfiguration compares on the next SetReader.
                        SSLcore = new SecurityCredentials(tptr_ctx);
                        SSLcore.Configure(protocol, isClient, validateCert, requireRevocationCheck, credentialOptions, certStore, certSubject, certhandle);
                        elementOwner.FireSSLStatus(this.printProtocol(protocol));
                    }
                    catch (nsoftware.Sys.Internal.Public.NSSystemException ex) {
                        // Native failures become code 273; the outer catch then wraps whatever
                        // escapes the method in a CodedException.
                        throw new CodedException(ex, 273, ex.Message);
                    }
                }

                // If we are acting as a client then we start the handshake
                if (isClient) {
                    elementOwner.FireSSLStatus("Starting secure channel handshake.");
                    // Only the client speaks first; a server waits for the peer's first bytes to
                    // arrive through WriteStream.
                    handleFirst();
                }
                // bufPos is still 0 here because handleFirst only sends, so both counters start
                // the session at zero.
                recvBufLen = bufPos;
            }
            catch (System.Exception e) {
                throw new CodedException(e);  // this just ensures that we are always using CodedExceptions
            }
        }
        /// <summary>
        /// Reports whether buffered data is waiting: decrypted bytes once secured, raw bytes when
        /// neither secured nor negotiating, and false during a handshake.
        /// </summary>
        public bool IsWritable() {
            if (secured) {
                return (recvBufLen > 0);
            }
            else if (!negotiating) {
                return (bufPos > 0);
            }
            return false;
        }
		public int ReadStream(
            byte[] buffer,
            int offset,
            int count
            ) {
            // Clamps to the room left in the caller's buffer; e.g. a 100-byte buffer with offset
            // 90 and count 50 gives 10.
            count = System.Math.Min(buffer.Length - offset, count);

            lock (rlock) {
                if (secured) {
                    // Once secured, only the decrypted prefix may be handed out, never the
                    // still-encrypted bytes behind it.
                    count = System.Math.Min(recvBufLen, count);
                }
                else {
                    count = System.Math.Min(bufPos, count);
                }

                // packet[offset..offset+count-1] = recv[0..count-1]
                Array.Copy(recvBuf, 0, buffer, offset, count);

                // recv[0..bufPos-count-1] = recv[count..bufPos-1]
                Array.Copy(recvBuf, count, recvBuf, 0, bufPos - count);
                // Shifting the rest to the front keeps the buffer anchored at index 0; both
                // counters drop by count, so the encrypted tail stays behind the remaining
                // plaintext.
                bufPos -= count;

                if (secured) {
                    // In plain mode recvBufLen is left alone because only bufPos counts raw data.
                    recvBufLen -= count;
                }

                // if the remote end is closed and our buffer is now empty, we're done
                if (remoteClosed && bufPos == 0) {
                    // Sends the local close token, if not yet sent, before the reader is told the
                    // stream has ended.
                    handleClose();

                    owner.SetEof(true);
                }

                return count;
            }
        }
		/// <summary>
		/// Entry point for bytes received from the network; under rlock it appends them and runs
		/// the whole decode and delivery cycle.
		/// </summary>
		public void WriteStream(
            byte[] data,
            int offset,
            int count
            ) {
            lock (rlock) {
                // recv[bufPos..bufPos+count-1] = data[offset..offset+count-1]
                Array.Copy(data, offset, recvBuf, bufPos, count);
                // A count of 0 is treated by handleReceived as the remote end disconnecting.
                handleReceived(count);
            }
        }
        /// <summary>
        /// Processes data received from the socket
        /// </summary>
        private void handleReceived(int count) {
            // Drives one chunk of input: handshake or decrypt steps repeat while a step reports
            // leftover undecoded bytes, then buffered data is pushed to the owner.
            bool more;
            if (count == 0) {
                // Only a disconnect during the handshake is reported; clearing negotiating lets
                // the delivery step below run.
                if (negotiating) {
                    elementOwner.FireSSLStatus("Remote end disconnected during SSL handshake.");
                    negotiating = false;
                }
            }
            else {
                // The copy in WriteStream already placed the bytes at bufPos; counting them here
                // makes them part of the undecoded tail.
                bufPos += count;
                if (negotiating) {
                    elementOwner.FireSSLStatus("Receiving " + count + " bytes of handshake data.");
                }
                // Bytes arriving when neither secured nor negotiating skip the loop and are
                // delivered raw below.
                more = secured || negotiating;
                while (more) {
                    // A server resumes the handshake inside this loop, so renegotiation bytes
                    // already buffered are processed at once.
                    if (needHandshake && !isClient) {
                        negotiating = true;
                        needHandshake = false;
                    }
                    if (negotiating) {
                        more = handleHandshake();
                    }
                    else if (secured) {
                        more = handleSecure();
                    }
                }
            }

            // A client must send its own first token again, which it does here once the current
            // input has been consumed.
            if (needHandshake) {
                if (isClient) {
                    handleFirst();
                }
                negotiating = true;
                needHandshake = false;
            }

            if (!negotiating) {
                // Example: secured with recvBufLen 300 and bufPos 350 offers 300 bytes; if the
                // owner takes 200, recvBufLen becomes 100, bufPos 150, and the remaining 150 bytes
                // move to the front.
                int read = secured ? recvBufLen : bufPos;
                // The owner returns how many bytes it accepted; the rest stays buffered for
                // ReadStream or the next delivery.
                read = owner.ReadBytes(recvBuf, 0, read);
                if (secured) {
                    recvBufLen -= read;
                }
                bufPos -= read;
                Array.Copy(recvBuf, read, recvBuf, 0, bufPos);
            }

            // End of stream is reported only once every buffered byte has been delivered.
            if (remoteClosed && bufPos == 0) {
                owner.SetEof(true);
            }
        }
        /// <summary>
        /// After the handshake it encrypts in chunks of at most cbMaxEncryptPacket; when not
        /// encrypting it passes bytes straight through with the given mode.
        /// </summary>
        public void WriteStreamAt(byte[] data, int offset, int count, int mode) {
            lock (elock) {
                ThrowPendingError();
                if (negotiating) {
                    // Writes during a handshake are refused with SocketException 10035 rather than
                    // queued.
                    throw new SocketException(10035);
                }
                if (encrypting) {
                    while (count > 0) {
                        // Example: count 40000 with a 16384-byte maximum gives chunks of 16384,
                        // 16384 and 7232, each sent as its own record.
                        int chunk = Math.Min(count, cbMaxEncryptPacket);
                        // Plaintext goes after the header room so Encrypt can fill header and
                        // trailer around it in place.
                        Array.Copy(data, offset, encBuf, cbPrefixLen, chunk);
                        int encLen = 0;
                        try {
                            // encLen is the length of the full record to send, starting at
                            // encBuf[0]; native failures become code 283.
                            encLen = nsoftware.Sys.Internal.Public.SSLSockFilter.Encrypt(encBuf, cbPrefixLen, cbSuffixLen, chunk, ctx);
                        }
                        catch (nsoftware.Sys.Internal.Public.NSSystemException ex) {
                            throw new CodedException(ex, 283, ex.Message);
                        }
                        // The plaintext length of the chunk is passed alongside the record length.
                        owner.ReadBlock(encBuf, 0, encLen, 1, chunk);
                        // Mode 2 gives the owner its own copy of this chunk's plaintext; mode 3
                        // clears the owner's buffer instead.
                        if (mode == 2) {
                            byte[] plain = new byte[chunk];
                            Array.Copy(data, offset, plain, 0, chunk);
                            owner.SetBuffer(plain);
                        }
                        else if (mode == 3) {
                            owner.SetBuffer(null);
                        }
                        count -= chunk;
                        offset += chunk;
                    }
                }
                else {
                    // Not encrypting: data, count and mode go to the owner unchanged.
                    owner.ReadBlock(data, offset, count, mode, count);
                }
            }
        }
        /// <summary>
        /// Starts the client side of the handshake
        /// </summary>
        private void handleFirst() {
            // Creates the client context and sends its first token; unless the call returns 590610
            // with a non-empty output buffer, nothing is sent.
            nsoftware.Sys.Internal.Public.SecBuffer msg;

            msg = default(nsoftware.Sys.Internal.Public.SecBuffer);

            // create the context
            uint SI;
            uint rlen = 0;
            ulong bounds = 0;
            // The same base request flags are used by handleHandshake, handleClose and
            // SendSSLAlert.
            SI = 49436;
            int ret = 0;
            byte[] alpnExt = this.buildAlpnExtension();  // build TLS extension for ALPN
            // When the platform lacks ALPN support, the protocols are dropped with a warning and
            // the handshake continues without them.
            if ((alpnExt != null) && (!alpnSupported)) {
                alpnExt = null;
                if (elementOwner != null)
                    elementOwner.FireSSLStatus("WARNING: The ALPN extension is not supported on this system. The ALPN extension is only supported on Windows 8.1/Windows Server 2012 or later.");
            }
            // ctx is passed by ref and created by this call; the token to send comes back in msg.
            if (alpnExt == null) {
                // No alpn extension
                ret = nsoftware.Sys.Internal.Public.SSLSockFilter.InitalizeSecurityContext(SSLcore.GetHandle(), hostName, SI, ref rlen, ref bounds, ref ctx, null, 0u, ref msg);
            }
            else {
                // Include alpn extension (application protocols buffer)
                ret = nsoftware.Sys.Internal.Public.SSLSockFilter.InitalizeSecurityContext(SSLcore.GetHandle(), hostName, SI, ref rlen, ref bounds, ref ctx, alpnExt, 18u, ref msg);
            }

            // send the packet to the server
            if ((ret == 590610) && (msg.cbBuffer != 0) && (nsoftware.Sys.Internal.Public.SSLSockFilter.GetPVBuffer(msg) != IntPtr.Zero)) {
                // The native buffer is freed in finally even if a status handler or the send
                // throws.
                try {
                    if (elementOwner != null)
                        elementOwner.FireSSLStatus(this.parseClientHandshake(nsoftware.Sys.Internal.Public.SSLSockFilter.GetBuffer(msg)));
                    if (elementOwner != null)
                        elementOwner.FireSSLStatus("Sending " + msg.cbBuffer + " bytes of handshake data.");
                    sendHandshake(msg);
                    negotiating = true;
                }
                finally {
                    nsoftware.Sys.Internal.Public.SSLSockFilter.FreeContextBuffer(msg);
                }
            }
        }
        /// <summary>
        /// Processes received handshake data
        /// </summary>
        private bool handleHandshake() {
            // Feeds buffered handshake bytes to the context and sends any reply; returns true when
            // the receive loop should call again, false when more input is needed or the handshake
            // stopped.
            nsoftware.Sys.Internal.Public.SecBuffer[] incomingEBuffer = new nsoftware.Sys.Internal.Public.SecBuffer[2];

            // setup return buffer
            nsoftware.Sys.Internal.Public.SecBuffer msg = default(nsoftware.Sys.Internal.Public.SecBuffer);

            uint SI;
            uint rlen = 0;
            ulong bounds = 0;
            int ret = 0;
            SI = 49436;

            //local variables
            bool server = !isClient;
            // Names the peer's role in messages: a server checks the client's certificate and a
            // client the server's.
            String certTypeString = server ? "client" : "server";

            // A server adds flag 2 only when validation is on; a client's flags are unchanged.
            if (server && validateCert) {
                SI |= 2u;
            }

            ret = nsoftware.Sys.Internal.Public.SSLSockFilter.GetSecurityContext(recvBuf, incomingEBuffer, SI, SSLcore.GetHandle(), server, bufPos, recvBufLen, ref msg, ref ctx, ref rlen, ref bounds);

            // An output token is handled for success, for 590610, or for an error whose returned
            // attributes have bit 16384 set, so a reply can still go out when the call fails.
            if (ret == 0 || ret == 590610 || (ret < 0 && (rlen & 16384u) != 0)) {
                if (server) {
                    // The status parse reads the first record in recvBuf: type 1 on the server
                    // yields the offered suites and, from the reply in msg, the chosen version and
                    // suite; type 2 on the client reads them from the received record.
                    if (serverStatusBufferType(recvBuf) == 1) {
                        elementOwner.FireSSLStatus(parseClientHandshake(recvBuf));
                        elementOwner.FireSSLStatus(serverHandshake(nsoftware.Sys.Internal.Public.SSLSockFilter.GetBuffer(msg)));
                        elementOwner.FireSSLStatus(serverCipherSuite(nsoftware.Sys.Internal.Public.SSLSockFilter.GetBuffer(msg)));
                    }
                }
                else {
                    if (serverStatusBufferType(recvBuf) == 2) {
                        elementOwner.FireSSLStatus(this.serverHandshake(recvBuf));
                        elementOwner.FireSSLStatus(serverCipherSuite(recvBuf));
                    }
                }

                // Reply tokens are sent and freed even when the status parsing above produced
                // empty text.
                if (msg.cbBuffer != 0 && nsoftware.Sys.Internal.Public.SSLSockFilter.GetPVBuffer(msg) != IntPtr.Zero) {
                    try {
                        elementOwner.FireSSLStatus("Sending " + msg.cbBuffer + " bytes of handshake data.");
                        sendHandshake(msg);
                    }
                    finally {
                        nsoftware.Sys.Internal.Public.SSLSockFilter.FreeContextBuffer(msg);
                    }
                }
            }

            // The same code handleSecure treats as needing more data; returning false leaves the
            // bytes buffered until more arrive.
            if (ret == -2146893032)
                return false;

            // Any other failure ends negotiation, reports the error through fireHandshakeComplete
            // and sends the close token; the method then continues with ret below 0, so the
            // success step is skipped.
            if (ret < 0) { // error
                String result;
                result = String.Format("Error during handshake: {0}", nsoftware.Sys.Internal.Public.NSSystem.FormatMessage(ret));

                negotiating = false;
                fireHandshakeComplete(new CodedException(276, result));
                signalClose();
            }

            // Consumed handshake bytes are dropped by resetting bufPos to recvBufLen; SaveExtra
            // then moves back bytes that came after the token and advances bufPos.
            bufPos = recvBufLen;
            //Check for extra data, move to their out buffer
            nsoftware.Sys.Internal.Public.SSLSockFilter.SaveExtra(recvBuf, incomingEBuffer, ref bufPos);
            if (ret == 0) {
                // establish the connection
                if (!server || validateCert) {
                    IntPtr pCertContext = IntPtr.Zero;  // remote cert
                    String status = null;              // verification status of remote cert
                    String subject = null;             // subject of remote cert
                    String issuerName = null;          // issuer of remote cert
                    String certString = null;          // PEM representation of the cert or chain
                    int certResult;
                    try {
                        // query for the first certificate to check
                        certResult = nsoftware.Sys.Internal.Public.SSLSockFilter.QueryContextAttributes(ctx, ref pCertContext);
                        if (certResult != 0) {
                            // error retrieving the peer cert
                            String error = "Can't find " + certTypeString + " certificate. Error " + certResult.ToString("X8");
                            elementOwner.FireSSLStatus(error);
                            // The error is recorded, but the flow continues to the authentication
                            // event with accept starting false.
                            fireConnectionError(new CodedException(280, error));
                        }
                        else {
                            // verify the certificate
                            certResult = verifyCertificate(pCertContext, server ? "" : this.hostName, (uint)(server ? 1 : 2), ref status, ref subject, ref issuerName, ref certString);
                            if (certResult != 0) {
                                String error = "Error verifying " + certTypeString + " certificate: " + certResult.ToString("X8");
                                elementOwner.FireSSLStatus(error);
                                fireConnectionError(new CodedException(280, error));
                            }
                        }
                        // A one-element array lets the event handler change the decision; it
                        // starts true only if no error was found.
                        bool[] accept = { certResult == 0 };
                        // fire an event (if not overridden, this will check for and abort on any errors)
                        elementOwner.FireSSLServerAuthentication(BufferUtil.ToLatin1Bytes(certString), subject, issuerName, status, accept);

                        // Rejection ends the handshake with an error and returns here, leaving
                        // secured false.
                        if (!accept[0]) {
                            // the user has specified to not continue with anything not verified
                            elementOwner.FireSSLStatus(certTypeString + " certificate verification failed. Aborting connection...");
                            Exception e = new System.SystemException(certTypeString + " certificate verification failed. Connection aborted.");
                            fireHandshakeComplete(e);
                            return false;
                        }
                    }
                    finally {
                        // don't leak the memory
                        if (pCertContext != IntPtr.Zero) {
                            // The peer certificate context is freed on every exit from this block,
                            // including the early return.
                            nsoftware.Sys.Internal.Public.WinSSL.CertFreeCertificateContext(pCertContext);
                        }
                    }
                }

                // State flips to secured before initStreamSizes sizes encBuf and before listeners
                // hear that the handshake completed.
                negotiating = false;
                secured = encrypting = true;

                elementOwner.FireSSLStatus(getNegotiatedSSLParameters());

                initStreamSizes();

                // A null error tells the channel the handshake succeeded.
                fireHandshakeComplete(null);
            }

            // Returning true makes the receive loop call again with the buffered bytes.
            if (ret == 590624) {
                elementOwner.FireSSLStatus("Client certificate requested from server.");

                return true;
            }

            // True when SaveExtra left bytes beyond the decrypted prefix that still need
            // processing.
            return (bufPos > recvBufLen);
        }
        /// <summary>
        /// Gets the PEM encoding of a certificate
        /// </summary>
        private String toPem(IntPtr certContext) {
            // Throws a plain Exception when the certificate has no DER encoding.
            byte[] certData = nsoftware.Sys.Internal.Public.CertLib.GetDEREncoded(certContext);

            if (certData == null || certData.Length == 0)
                throw new Exception();

            // encode a PEM form of the base64 data
            byte[] pem = BufferUtil.ToPem(BufferUtil.CloneOrNull(certData), "CERTIFICATE");
            return BufferUtil.GetString(pem);
        }
        /// <summary>
        /// Decrypts SSL data received from the socket
        /// </summary>
		private bool handleSecure() {
            // Decrypts from the first undecrypted byte at recvBufLen; LocateData then updates
            // recvBufLen and bufPos from the returned buffers.
            nsoftware.Sys.Internal.Public.SecBuffer[] incomingEBuffer = new nsoftware.Sys.Internal.Public.SecBuffer[4];    // temp buffer with the decrypted data in it after the call
            int ret = nsoftware.Sys.Internal.Public.SSLSockFilter.DecryptData(incomingEBuffer, ctx, recvBuf, recvBufLen, bufPos);

            // see if we actually need more data
            if (ret == -2146893032) return false;

            // check for an SSL close packet hidden in an empty data buffer
            if ((isWindowsXP || forceCloseAlertCheck) && ret == 0) {
                // Starting at index 1, the first buffer of type 1 with zero length stops the scan;
                // the record is treated as the close packet only if the byte at recvBufLen is 21.
                for (int i = 1; i < incomingEBuffer.Length; i++) {
                    if (incomingEBuffer[i].BufferType == 1u && incomingEBuffer[i].cbBuffer == 0) {
                        // if this is actually an SSL close packet, ret = 590615
                        if (recvBuf[recvBufLen] == 21) {
                            ret = 590615;
                        }
                        break;
                    }
                }
            }

            // check if the remote end has closed the session
            if (ret == 590615) {
                // With secured now false, ReadStream and delivery fall back to bufPos counts and
                // the receive loop stops.
                remoteClosed = true;
                secured = false;

                elementOwner.FireSSLStatus("Remote end signaled end of session.");

                // The local close token is sent only if it has not gone out already.
                if (encrypting) {
                    handleClose();
                }
            }
            else if (ret == 590625) {
                // renegotiation requested
                if (renegotiationEnabled) {
                    // Acted on by handleReceived after this step, not here.
                    needHandshake = true;
                }
                else {
                    elementOwner.FireSSLStatus("Renegotiate is disabled. Send NO_RENEGOTIATION alert message.");
                    // Sent as a non-fatal alert with code 100, which the status text above names.
                    SendSSLAlert(false, 100);
                }
            }
            else if (ret != 0) {
                // With renegotiation disabled, a decrypt failure also sends the close token and
                // notifies the channel before the error is thrown.
                if (!renegotiationEnabled) {
                    signalClose();
                }
                String Desc;
                Desc = "Error decrypting data: " + nsoftware.Sys.Internal.Public.NSSystem.FormatMessage(ret);
                // Code 284 propagates out of WriteStream to the code that delivered the bytes.
                throw new CodedException(284, Desc);
            }

            // Runs after a close or renegotiation result as well, so plaintext from the same call
            // is still placed.
            nsoftware.Sys.Internal.Public.SSLSockFilter.LocateData(recvBuf, incomingEBuffer, ref recvBufLen, ref bufPos);

            // The loop continues only while still secured and undecrypted bytes remain.
            return secured && (bufPos > recvBufLen);
        }
        /// <summary>
        /// Verifies the certificate chain of the peer and describes the result
        /// </summary>
        private int verifyCertificate(IntPtr pCertContext, String serverName, uint authType, ref String status, ref String subject, ref String issuer, ref String certString) {
            // Builds the peer's chain, checks it against policy and returns the policy error code,
            // 0 when valid; status, subject, issuer and PEM text come back through the ref
            // parameters.
            IntPtr chainContext = IntPtr.Zero;
            certString = "";
            int result = 0;
            subject = nsoftware.Sys.Internal.Public.CertLib.GetSubject(pCertContext);
            issuer = nsoftware.Sys.Internal.Public.CertLib.GetIssuer(pCertContext);
            try {
                try {
                    chainContext = nsoftware.Sys.Internal.Public.CertMgrLib.GetChainContext(pCertContext, chainFlags);
                }
                catch (nsoftware.Sys.Internal.Public.NSSystemException ex) {
                    result = 274;
                    // raise throws, so this failure propagates to the caller of handleHandshake as
                    // a CodedException.
                    raise(new CodedException(ex));
                    return result;
                }

                nsoftware.Sys.Internal.Public.CERT_CHAIN_POLICY_STATUS policyStatus = default(nsoftware.Sys.Internal.Public.CERT_CHAIN_POLICY_STATUS);
                if (!nsoftware.Sys.Internal.Public.SSLSockFilter.VerifyCertificateChainPolicy(serverName, chainContext, authType, verification, ref policyStatus)) {
                    result = 275;
                    String desc = "Cannot verify certificate chain: " + nsoftware.Sys.Internal.Public.NSSystem.FormatLastError();
                    raise(new CodedException(275, desc));
                    return result;
                }

                result = (int)policyStatus.dwError;
                // Example: a client checking host with error 0x800B010F gets "host [800B010F] The
                // certificate's CN name does not match the passed value."; a zero error replaces
                // the whole text with "OK".
                status = serverName + " [" + policyStatus.dwError.ToString("X8") + "] ";
                switch (policyStatus.dwError) {
                    case 0:
                        status = "OK";
                        break;
                    case 0x80092010:
                        status += "The certificate or signature has been revoked.";
                        break;
                    case 0x80092013:
                        status += "Since the revocation server was offline, the called function was not able to complete the revocation check.";
                        break;
                    case 0x80096004:
                        status += "The signature of the certificate cannot be verified.";
                        break;
                    case 0x80096019:
                        status += "The certificate's basic constraints are invalid or missing.";
                        break;
                    case 0x800B0101:
                        status += "A required certificate is not within its validity period.";
                        break;
                    case 0x800B0102:
                        status += "The validity periods of the certification chain do not nest correctly.";
                        break;
                    case 0x800B0103:
                        status += "A certificate that can only be used as an end-entity is being used as a CA or visa versa.";
                        break;
                    case 0x800B0106:
                        status += "A certificate is being used for a non permitted purpose.";
                        break;
                    case 0x800B0109:
                        status += "A certification chain processed correctly but terminated in a root certificate not trusted by the trust provider.";
                        break;
                    case 0x800B010A:
                        status += "A chain of certificates was not correctly created.";
                        break;
                    case 0x800B010C:
                        status += "A certificate in the chain has been explicitly revoked by its issuer.";
                        break;
                    case 0x800B010D:
                        status += "The root certificate is a testing certificate and policy settings disallow test certificates.";
                        break;
                    case 0x800B010E:
                        status += "The revocation process could not continue. The certificates could not be checked.";
                        break;
                    case 0x800B010F:
                        status += "The certificate's CN name does not match the passed value.";
                        break;
                    case 0x800B0110:
                        status += "The certificate is not valid for the requested usage.";
                        break;
                    default:
                        status += "(unknown status code)";
                        break;
                }

                // With the full chain on, every certificate of every simple chain is appended as
                // PEM, separated by CRLF; otherwise only the peer certificate is encoded.
                if (includeFullChain && chainContext != IntPtr.Zero) {
                    // encode every certificate of every chain
                    IntPtr chain = nsoftware.Sys.Internal.Public.CertMgrLib.GetChain(chainContext);
                    int chainCount = nsoftware.Sys.Internal.Public.CertMgrLib.GetChainCount(chainContext);
                    for (int i = 0; i < chainCount; i++) {
                        IntPtr elem = nsoftware.Sys.Internal.Public.CertMgrLib.GetChainElem(chain);
                        int elemCount = nsoftware.Sys.Internal.Public.CertMgrLib.GetChainElemCount(chain);
                        // The inner loop also stops at the first null certificate context.
                        for (int j = 0; j < elemCount && nsoftware.Sys.Internal.Public.CertMgrLib.GetCertContext(elem) != IntPtr.Zero; j++) {
                            IntPtr cert = nsoftware.Sys.Internal.Public.CertMgrLib.GetCertContext(elem);
                            if (certString.Length > 0) certString += "\r\n";
                            certString += toPem(cert);
                            elem = nsoftware.Sys.Internal.Public.CertMgrLib.GetNextChainElem(elem);
                        }
                        chain = nsoftware.Sys.Internal.Public.CertMgrLib.GetNextChain(chain);
                    }
                }
                else {
                    certString = toPem(pCertContext);
                }
            }
            finally {
                // The chain context is freed on every path, including the ones that throw.
                if (chainContext != IntPtr.Zero) {
                    nsoftware.Sys.Internal.Public.WinSSL.CertFreeCertificateChain(chainContext);
                }
            }
            return result;
        }
        /// <summary>
        /// Retrieves the header, trailer and message sizes and allocates the encryption buffer
        /// </summary>
        private void initStreamSizes() {
            // Example: header 5, maximum message 16384 and trailer 48 give a 16437-byte encBuf.
            nsoftware.Sys.Internal.Public.SecPkgContext_StreamSizes sizes = default(nsoftware.Sys.Internal.Public.SecPkgContext_StreamSizes);
            int ret = nsoftware.Sys.Internal.Public.SSLSockFilter.QueryContextAttributes(ctx, ref sizes);
            if (ret != 0) {
                // raise throws here, so fireHandshakeComplete(null) in handleHandshake is skipped
                // and the exception reaches WriteStream's caller.
                raise(new System.SystemException("Could not retrieve needed SSL parameters from the system: 0x" + ret.ToString("x")));
            }
            else {
                cbPrefixLen = sizes.cbHeader;
                cbMaxEncryptPacket = sizes.cbMaximumMessage;
                cbSuffixLen = sizes.cbTrailer;
                try {
                    encBuf = new byte[cbPrefixLen + cbMaxEncryptPacket + cbSuffixLen];
                }
                catch (System.SystemException e) {
                    raise(e);
                }
            }
        }
        /// <summary>
        /// Marks the reader with the error and, when the events object is a ChannelState, fires its
        /// Error with the code; the handshake itself carries on to the authentication event.
        /// </summary>
        private void fireConnectionError(Exception ex) {
            CodedException error = (ex is CodedException) ? (CodedException)ex : new CodedException(ex);
            if (owner != null) {
                owner.SetException(error);
            }
            if (elementOwner != null) {
                ChannelState state = elementOwner as ChannelState;
                if (state != null) {
                    state.FireError(error.ErrorCode(), ex.Message);
                }
            }
        }
        /// <summary>
        /// Copies the native token into managed bytes and hands it to the owner with mode 1, the
        /// same mode WriteStreamAt uses for records; with no owner the token is dropped.
        /// </summary>
        private void sendHandshake(nsoftware.Sys.Internal.Public.SecBuffer msg) {
            byte[] data = nsoftware.Sys.Internal.Public.SSLSockFilter.GetBuffer(msg);
            if (owner != null) {
                owner.ReadBlock(data, 0, data.Length, 1, data.Length);
            }
        }
        /// <summary>
        /// Setting ctx to null makes a second call do nothing.
        /// </summary>
        private void deleteContext() {
            if (ctx != null) {
                nsoftware.Sys.Internal.Public.WinSSL.DeleteSecurityContext(ctx);
                ctx = null;
            }
        }
        /// <summary>
        /// Sends the SSL close notification
        /// </summary>
        private void handleClose() {
            // Builds the close token by applying a control token to ctx and running one more
            // InitalizeSecurityContext step; if the first call fails it returns with encrypting
            // still true.
            if (encrypting) {
                nsoftware.Sys.Internal.Public.SecBuffer msg = default(nsoftware.Sys.Internal.Public.SecBuffer);
                uint rlen = 0;
                ulong bounds = 0;
                if (nsoftware.Sys.Internal.Public.SSLSockFilter.ApplyControlToken(ref msg, ref ctx) < 0) {
                    return;
                }
                uint SI = 49436;
                int ret = nsoftware.Sys.Internal.Public.SSLSockFilter.InitalizeSecurityContext(SSLcore.GetHandle(), hostName, SI, ref rlen, ref bounds, ref ctx, null, 0u, ref msg);
                if (ret >= 0) {
                    if (nsoftware.Sys.Internal.Public.SSLSockFilter.GetPVBuffer(msg) != IntPtr.Zero && msg.cbBuffer != 0) {
                        try {
                            sendHandshake(msg);
                        }
                        finally {
                            nsoftware.Sys.Internal.Public.SSLSockFilter.FreeContextBuffer(msg);
                        }
                    }
                }
                // Cleared even when the step failed or produced no token, so the close is tried
                // only once per session.
                encrypting = false;
            }
        }
        /// <summary>
        /// Sends the close token if needed; exceptions go to ReportError instead of propagating.
        /// </summary>
        public void Flush() {
            try {
                handleClose();
            }
            catch (System.Exception e) {
                ReportError(e);
            }
        }
        /// <summary>
        /// Used on fatal handshake and decrypt errors: sends the close token, then lets a
        /// ChannelBase react.
        /// </summary>
        private void signalClose() {
            Flush();
            if (elementOwner != null) {
                ChannelBase channel = elementOwner as ChannelBase;
                if (channel != null) {
                    channel.OnSecureChannelClosed();
                }
            }
        }
        /// <summary>
        /// Builds an alert for the current context with the role flag (true for a server), the
        /// fatal flag and the code, then sends it like a handshake token; a build failure throws.
        /// </summary>
        private void SendSSLAlert(bool fatal, int code) {
            nsoftware.Sys.Internal.Public.SecBuffer alert = default(nsoftware.Sys.Internal.Public.SecBuffer);
            uint SI = 49436;
            int ret = nsoftware.Sys.Internal.Public.SSLSockFilter.BuildAlertMessage(ref alert, SSLcore.GetHandle(), ctx, SI, !isClient, fatal, (uint)code);
            if (ret < 0) {
                throw new CodedException(String.Format("Error during build alert message: {0}", nsoftware.Sys.Internal.Public.NSSystem.FormatMessage(ret)));
            }
            if (nsoftware.Sys.Internal.Public.SSLSockFilter.GetPVBuffer(alert) != IntPtr.Zero && alert.cbBuffer != 0) {
                try {
                    sendHandshake(alert);
                }
                finally {
                    nsoftware.Sys.Internal.Public.SSLSockFilter.FreeContextBuffer(alert);
                }
            }
        }
        /// <summary>
        /// Describes the negotiated protocol, cipher, hash and key exchange
        /// </summary>
        private String getNegotiatedSSLParameters() {
            // Maps values through fixed tables, two values per protocol name; unknown values print
            // in hex, e.g. dwProtocol 1024 gives TLS1.2 while 4096 gives 00001000.
            nsoftware.Sys.Internal.Public.SecPkgContext_ConnectionInfo info = default(nsoftware.Sys.Internal.Public.SecPkgContext_ConnectionInfo);
            String result;
            if (nsoftware.Sys.Internal.Public.SSLSockFilter.QueryContextAttributes(ctx, ref info) != 0) {
                result = "Connection info not available.";
            }
            else {
                String text = "Negotiated SSL parameters:";
                text += " Protocol: ";
                switch (info.dwProtocol) {
                    case 1:
                    case 2:
                        text += "PCT1";
                        break;
                    case 4:
                    case 8:
                        text += "SSL2";
                        break;
                    case 16:
                    case 32:
                        text += "SSL3";
                        break;
                    case 64:
                    case 128:
                        text += "TLS1";
                        break;
                    case 256:
                    case 512:
                        text += "TLS1.1";
                        break;
                    case 1024:
                    case 2048:
                        text += "TLS1.2";
                        break;
                    default:
                        text += info.dwProtocol.ToString("X8");
                        break;
                }

                text += " Cipher: ";
                switch (info.aiCipher) {
                    case 26113:
                    case 26124:
                        text += "DES";
                        break;
                    case 26114:
                        text += "RC2";
                        break;
                    case 26115:
                        text += "Triple DES";
                        break;
                    case 26122:
                        text += "Skipjack";
                        break;
                    case 26126:
                    case 26127:
                    case 26128:
                    case 26129:
                        text += "AES";
                        break;
                    case 26625:
                        text += "RC4";
                        break;
                    default:
                        // Unknown cipher ids print as four hex digits, e.g. 26128 maps to AES but
                        // 26130 prints 6612.
                        text += info.aiCipher.ToString("X4");
                        break;
                }
                text = text + " Cipher strength: " + info.dwCipherStrength;

                text += " Hash: ";
                switch (info.aiHash) {
                    case 32771:
                        text += "MD5";
                        break;
                    case 32772:
                        text += "SHA";
                        break;
                    case 32780:
                        text += "SHA256";
                        break;
                    case 32781:
                        text += "SHA384";
                        break;
                    case 32782:
                        text += "SHA512";
                        break;
                    default:
                        text += info.aiHash.ToString("X4");
                        break;
                }
                text = text + " Hash strength: " + info.dwHashStrength;

                text += " Key exchange: ";
                switch (info.aiExch) {
                    case 9216:
                    case 41984:
                        text += "RSA";
                        break;
                    case 43522:
                        text += "DH Ephemeral";
                        break;
                    case 43524:
                        text += "KEA";
                        break;
                    case 44550:
                        text += "ECDH Ephemeral RSA";
                        break;
                    default:
                        text += info.aiExch.ToString("X4");
                        break;
                }
                text = text + " Key exchange strength: " + info.dwExchStrength;
                result = text;
            }
            return result;
        }
        /// <summary>
        /// Always throws e, so nothing after a raise call on the same path runs.
        /// </summary>
        private void raise(System.Exception e) {
            throw e;
        }
        /// <summary>
        /// Ends the handshake, successfully when the error is null
        /// </summary>
        private void fireHandshakeComplete(System.Exception ex) {
            // Reports a non-null error through ReportError, passes the error (null on success) to
            // a ChannelBase, then calls Close on the reader in both cases.
            CodedException error = null;
            if (ex != null) {
                error = (ex is CodedException) ? (CodedException)ex : new CodedException(ex);
                ReportError(error);
            }
            if (elementOwner != null) {
                ChannelBase channel = elementOwner as ChannelBase;
                if (channel != null) {
                    channel.OnSecureChannelError(error);
                }
            }
            if (owner != null) {
                owner.Close();
            }
        }
        /// <summary>
        /// Builds the TLS extension for ALPN
        /// </summary>
        private byte[] buildAlpnExtension() {
            // Layout: 32-bit total length (list + 6), 32-bit value 2, 16-bit list length, then
            // each name as a length byte and Latin-1 bytes. Example "h2,http/1.1": the list is 1+2
            // + 1+8 = 12 bytes, the total field is 18 and the result is 22 bytes; names over 255
            // characters are skipped.
            if (BufferUtil.IsEmpty(alpnProtos)) {
                return null;
            }
            ByteBuilder ext = new ByteBuilder();
            string[] protos = BufferUtil.Split(alpnProtos, ",");
            // An empty split result gives null, so no extension is offered.
            if (protos.Length == 0) {
                return null;
            }
            ByteBuilder list = new ByteBuilder();
            for (int i = 0; i < protos.Length; i++) {
                if (protos[i].Length <= 255) {
                    list.AppendByte((byte)(protos[i].Length & 255));
                    list.AppendBytes(BufferUtil.ToLatin1Bytes(protos[i]));
                }
            }
            byte[] listBytes = list.ToArray();
            ext.AppendInt32(listBytes.Length + 4 + 2);
            ext.AppendInt32(2);
            ext.AppendInt16(listBytes.Length);
            ext.AppendBytes(listBytes);
            return ext.ToArray();
        }
        /// <summary>
        /// Gets the handshake message type of a record
        /// </summary>
        private int serverStatusBufferType(byte[] inbuf) {
            // Skips the five-byte record header (one byte and two 16-bit fields) and returns the
            // next byte; any exception while reading returns -1, so handleHandshake fires no
            // status.
            try {

                TlsReader Ar = new TlsReader();
                Ar.StartRecord(inbuf);
                Ar.ReadUInt8();
                Ar.ReadUInt16();
                Ar.ReadUInt16();

                return Ar.ReadUInt8();
            }
            catch {
                return -1;
            }
        }
        /// <summary>
        /// Lists the cipher suites offered in a client hello
        /// </summary>
        private String parseClientHandshake(byte[] inbuf) {
            // Walks the record header, handshake header, version, 32-byte random and the
            // length-prefixed session field, then the suite list; a list length of 6 gives 3
            // suites, named by CipherSuiteNames and joined with ";" and a new indented line. Any
            // failure empties the text, so a partial list is never returned.
            TextBuffer2 Cin_ = new TextBuffer2();

            try {
                TlsReader Ar = new TlsReader();
                Ar.StartRecord(inbuf);
                Ar.ReadUInt8(); // content type
                Ar.ReadUInt16();
                Ar.ReadUInt16();
                Ar.ReadUInt8(); // handshake type
                Ar.ReadUInt24(); // three byte length
                Ar.ReadUInt16(); // client version

                Ar.Skip(32); // random.size

                // Skips a field whose length is given by the byte read just before it.
                Ar.Skip(Ar.ReadUInt8());

                // read in the cipher list
                int count = Ar.ReadUInt16() / 2;

                Cin_.AppendString("Cipher Suites:\r\n    ");
                for (int i = 0; i < count; i++) {
                    int cipher = (Ar.ReadUInt16() & 0xffff);

                    if (i > 0) Cin_.AppendString(";\r\n    ");
                    Cin_.AppendString(CipherSuiteNames.GetName(cipher));
                }

            }
            catch {
                Cin_.Truncate(0);
            }

            return Cin_.ToText();
        }
        /// <summary>
        /// Retrieves the selected cipher suite from a server hello
        /// </summary>
        private String serverCipherSuite(byte[] inbuf) {
            // Same walk as parseClientHandshake, but reads a single two-byte suite after the
            // session field; a failure gives empty text.
            TextBuffer2 Cin_ = new TextBuffer2();

            try {
                TlsReader Ar = new TlsReader();
                Ar.StartRecord(inbuf);
                Ar.ReadUInt8(); // content type
                Ar.ReadUInt16();
                Ar.ReadUInt16();
                Ar.ReadUInt8(); // handshake type
                Ar.ReadUInt24(); // three byte length
                Ar.ReadUInt16(); // server version

                Ar.Skip(32); // random.size

                Ar.Skip(Ar.ReadUInt8());

                int cipher = (Ar.ReadUInt16() & 0xffff);

                Cin_.AppendString("Selected Cipher Suite: ");
                Cin_.AppendString(CipherSuiteNames.GetName(cipher));
            }
            catch {
                Cin_.Truncate(0);
            }

            return Cin_.ToText();
        }
        /// <summary>
        /// Parses a packet to get the SSL version out
        /// </summary>
        private String serverHandshake(byte[] inbuf) {
            // Takes the version from the record header right after the content type; e.g. 771
            // prints TLS1.2 and 772 prints "Unknown (772)".
            TextBuffer2 Cin_ = new TextBuffer2();

            try {
                TlsReader Ar = new TlsReader();
                Ar.StartRecord(inbuf);
                Ar.ReadUInt8(); // content type

                int version = Ar.ReadUInt16();

                Cin_.AppendString("Selected TLS Version: ");
                switch (version) {
                    case 771:
                        Cin_.AppendString("TLS1.2");
                        break;
                    case 770:
                        Cin_.AppendString("TLS1.1");
                        break;
                    case 769:
                        Cin_.AppendString("TLS1.0");
                        break;
                    case 768:
                        Cin_.AppendString("SSL3.0");
                        break;
                    default:
                        Cin_.AppendString("Unknown (" + version + ")");
                        break;
                }

            }
            catch {
                Cin_.Truncate(0);
            }

            return Cin_.ToText();
        }
        /// <summary>
        /// Converts the protocol value into a human readable format
        /// </summary>
        private String printProtocol(int x) {
            // Each mask covers two bits that name the same version; e.g. 3840 (3072 | 768) gives
            // "Enabling TLS versions: TLS1.2 TLS1.1 " with a trailing space.
            String result = "Enabling TLS versions: ";

            if ((x & 3072) != 0) result += "TLS1.2 ";
            if ((x & 768) != 0) result += "TLS1.1 ";
            if ((x & 192) != 0) result += "TLS1.0 ";
            if ((x & 48) != 0) result += "SSL3.0 ";
            if ((x & 12) != 0) result += "SSL2.0 ";
            if ((x & 3221225472L) != 0) result += "UNI ";
            if ((x & 3) != 0) result += "PCT1";

            return result;
        }
    }
}
