/*
 * Wraps one TCP socket for an owner object. While disconnected it stores host, port and
 * socket-option settings, resolves host names on the thread pool, connects on a worker thread, and
 * moves bytes both ways through the base class's receive buffer. Setters record a value and push
 * it to the socket only when one is connected; ApplySocketOptions copies every stored value onto a
 * socket once CompleteConnect sees it connected. Flush starts a connection, ConnectWorker binds
 * and connects, CompleteConnect reports success or the pending error, and ResumeTransfer shuts
 * down and closes. Thread-pool callbacks compare a token or socket against the current one, so
 * results for an abandoned lookup or a replaced socket are dropped.
 */
namespace PaymentGateway
{
    #region Usings

    using System;
    using System.Net;
    using System.Net.Sockets;
    using System.Threading;

    #endregion

    /// <summary>
    /// Stored fields are the source of truth while no socket exists. Once a socket exists, the
    /// endpoint getters read from it, and the host and port setters refuse changes with a
    /// CodedException. Almost every member takes SyncObject.
    /// </summary>
    internal class TcpConnection : BufferedSocketBase, IPropertyBag
    {
        #region Fields

        /// <summary>
        /// Identity of the current remote lookup. ResolveRemoteHost writes its result only while
        /// the token it was queued with is still this object, so clearing or replacing the token
        /// abandons an older lookup.
        /// </summary>
        private object remoteResolveToken = null;
        /// <summary>
        /// Null means not yet resolved, and Flush throws code 102 while it is still null.
        /// </summary>
        private IPAddress remoteAddress = null;
        /// <summary>
        /// Plays the same role as remoteResolveToken for lookups started by SetLocalHost.
        /// </summary>
        private object localResolveToken = null;
        /// <summary>
        /// Bind address for ConnectWorker. Flush fills it with IPAddress.Any or IPAddress.IPv6Any
        /// when no local host was resolved.
        /// </summary>
        private IPAddress localAddress = null;
        private string remoteHost = "";
        private int remotePort = 0;
        /// <summary>
        /// Chooses the preferred address family when a DNS lookup returns several addresses, and
        /// the family of the wildcard bind address chosen in Flush.
        /// </summary>
        private bool ipv6Enabled = false;
        private string localHost = "";
        private int localPort = 0;
        /// <summary>
        /// Set to 64 KB when Platform.GetOsMajorVersion() is below 6, otherwise 0. Zero leaves the OS default,
        /// because ApplySocketOptions applies only sizes above 2048.
        /// </summary>
        private int receiveBufferSize = Platform.GetOsMajorVersion() < 6 ? 65536 : 0;
        private int sendBufferSize = Platform.GetOsMajorVersion() < 6 ? 65536 : 0;
        /// <summary>
        /// With lingerTime 0, this default of true maps to LingerOption(false, 0) in
        /// ApplySocketOptions, so Close returns without lingering.
        /// </summary>
        private bool lingerEnabled = true;
        private int lingerTime = 0;
        private bool debugEnabled = false;
        private bool keepAliveEnabled = false;
        private int keepAliveTime = 0;
        private int keepAliveInterval = 0;
        /// <summary>
        /// True from the moment ConnectWorker claims the socket until CompleteConnect runs.
        /// ResumeTransfer skips both Shutdown calls while this is set and the socket has not yet
        /// connected.
        /// </summary>
        private bool connecting = false;
        /// <summary>
        /// These delegates are built once in the constructor and reused for every BeginReceive and
        /// thread-pool item, rather than allocating a new one each time.
        /// </summary>
        private AsyncCallback receiveCallback = null;
        private WaitCallback resolveRemoteCallback = null;
        private WaitCallback resolveLocalCallback = null;
        private WaitCallback writeWaitCallback = null;
        private WaitCallback connectCallback = null;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Binds the cached delegates to this instance's handlers. The accepted socket and state go
        /// unchanged to the base class.
        /// </summary>
        internal TcpConnection(ITimeoutProvider provider, Socket acceptedSocket, object state)
            : base(provider, acceptedSocket, state)
        {
            this.receiveCallback = new AsyncCallback(this.OnReceive);
            this.resolveLocalCallback = new WaitCallback(this.ResolveLocalHost);
            this.resolveRemoteCallback = new WaitCallback(ResolveRemoteHost);
            this.writeWaitCallback = new WaitCallback(this.WaitForWritable);
            this.connectCallback = new WaitCallback(ConnectWorker);
        }

        #endregion

        #region Nested Types

        /// <summary>
        /// Work item handed to WaitForWritable after a send would block. Socket is the socket the
        /// send started on, so the worker can stop if it has been replaced. WaitForWrite tells
        /// whether SendRaw is still waiting, and SendRaw clears it when its wait fails.
        /// </summary>
        private sealed class PendingSend
        {
            #region Fields

            public object Socket = null;
            public bool WaitForWrite = false;

            #endregion

            #region Constructors and Destructors

            public PendingSend(object target, bool waitForWrite)
            {
                Socket = target;
                WaitForWrite = waitForWrite;
            }

            #endregion
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Prefers the live socket's remote endpoint and returns its address as text. Without one,
        /// it falls back to the stored RemoteHost string, which may be a name, a literal address or
        /// empty. Failures reading the endpoint are wrapped in CodedException.
        /// </summary>
        public string GetRemoteHost()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.RemoteEndPoint != null)
                {
                    try
                    {
                        return ((IPEndPoint)socket.RemoteEndPoint).Address.ToString();
                    }
                    catch (Exception ex)
                    {
                        throw new CodedException(ex);
                    }
                }

                return remoteHost;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Stores the host and resolves it into remoteAddress before returning. Null becomes empty
        /// and leaves no address, and a literal address is parsed in place. Any other text is
        /// looked up by ResolveRemoteHost on the thread pool while this thread loops on
        /// owner.WaitStep.
        /// </summary>
        public void SetRemoteHost(string host)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null)
                {
                    throw new CodedException(101, "Cannot change the RemoteHost at this time. A connection is in progress.");
                }

                remoteHost = host != null ? host : "";
                remoteAddress = null;
                if (remoteHost.Length == 0)
                {
                    return;
                }

                // TryParse writes null to its out argument on failure, so for a name remoteAddress
                // is still null here.
                if (IPAddress.TryParse(remoteHost, out remoteAddress))
                {
                    return;
                }

                remoteAddress = null;
                // A fresh token marks this lookup as the current one. The finally below clears it,
                // so a result that arrives after an exception here is ignored.
                remoteResolveToken = new object();
                try
                {
                    owner.ClearPendingError();
                    ThreadPool.QueueUserWorkItem(resolveRemoteCallback, remoteResolveToken);

                    // Waits only for an address, unlike SetLocalHost, which also stops on owner.S.
                    // A failed remote lookup must therefore be surfaced by owner.WaitStep throwing, or
                    // this loop does not end.
                    while (remoteAddress == null)
                    {
                        owner.WaitStep();
                    }
                }
                finally
                {
                    remoteResolveToken = null;
                }
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Returns the live endpoint's port when a socket has one, otherwise the stored remotePort,
        /// which defaults to 0.
        /// </summary>
        public int GetRemotePort()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.RemoteEndPoint != null)
                {
                    try
                    {
                        return ((System.Net.IPEndPoint)socket.RemoteEndPoint).Port;
                    }
                    catch (Exception ex)
                    {
                        throw new CodedException(ex);
                    }
                }

                return remotePort;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Order of preference: the bound socket's local address, then the stored LocalHost text,
        /// then the machine name from Dns.GetHostName when neither is available.
        /// </summary>
        public string GetLocalHost()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.LocalEndPoint != null)
                {
                    try
                    {
                        return ((System.Net.IPEndPoint)socket.LocalEndPoint).Address.ToString();
                    }
                    catch (Exception ex)
                    {
                        throw new CodedException(ex);
                    }
                }

                if (localHost.Length > 0)
                {
                    return localHost;
                }

                return Dns.GetHostName();
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Mirrors SetRemoteHost for the bind address, raising code 1119 instead of 101 when a
        /// socket exists.
        /// </summary>
        public void SetLocalHost(string host)
        {
            string message;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null)
                {
                    message = "Cannot change the LocalHost at this time. A connection is in progress.";
                    throw new CodedException(1119, message);
                }

                if (host == null)
                {
                    host = "";
                }

                localHost = host;
                localAddress = null;
                if (localHost.Length == 0)
                {
                    return;
                }

                if (IPAddress.TryParse(localHost, out localAddress))
                {
                    return;
                }

                this.localResolveToken = new object();
                try
                {
                    owner.ClearPendingError();
                    ThreadPool.QueueUserWorkItem(resolveLocalCallback, this.localResolveToken);
                    // Also stops when ResolveLocalHost records a lookup failure in
                    // owner.currentError. In that case localAddress stays null, and Flush later
                    // falls back to the wildcard address.
                    while (localAddress == null && owner.currentError == null)
                    {
                        owner.WaitStep();
                    }
                }
                finally
                {
                    this.localResolveToken = null;
                }
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Returns the live local port when bound, otherwise the stored localPort, where 0 lets
        /// ConnectWorker choose.
        /// </summary>
        public int GetLocalPort()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.LocalEndPoint != null)
                {
                    try
                    {
                        return ((System.Net.IPEndPoint)socket.LocalEndPoint).Port;
                    }
                    catch (Exception ex)
                    {
                        throw new CodedException(ex);
                    }
                }

                return localPort;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Accepted only while no socket exists, and used by ConnectWorker's Connect call. No range
        /// check is made here.
        /// </summary>
        public void SetRemotePort(int port)
        {
            string message;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket == null)
                {
                    remotePort = port;
                }
                else
                {
                    message = "Cannot change the RemotePort at this time. A connection is in progress.";
                    throw new CodedException(100, message);
                }
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Zero lets ConnectWorker choose a port, searching from 512 upward when IsEnabled returns
        /// true. Any other value is bound exactly, and a bind failure then fails the connection.
        /// </summary>
        public void SetLocalPort(int port)
        {
            string message;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null)
                {
                    message = "Cannot change the LocalPort at this time. A connection is in progress.";
                    throw new CodedException(106, message);
                }

                localPort = port;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Takes no lock and affects only later lookups and later Flush calls, so an address
        /// already resolved keeps its family.
        /// </summary>
        public void SetIPv6Enabled(bool enabled)
        {
            ipv6Enabled = enabled;
        }

        public bool GetIPv6Enabled()
        {
            return ipv6Enabled;
        }

        /// <summary>
        /// Returns the receive buffer's capacity (its array length), not a count of bytes held in
        /// it.
        /// </summary>
        public int GetReceiveDataLength()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return buffer.Length;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Rejected with code 0 once connected. Before that, it sets the option on an unconnected
        /// socket if one exists, stores the size, and replaces the receive buffer with a new array
        /// of exactly that size, so bytes held in the old array are no longer reachable.
        /// </summary>
        public void SetReceiveBufferSize(int size)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.Connected)
                {
                    throw new CodedException(0, "Cannot change the RecvBufferSize at this time. A connection is in progress.");
                }

                if (socket != null)
                {
                    socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, size);
                }

                receiveBufferSize = size;
                buffer = new byte[size];
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Unlike SetReceiveBufferSize, this never throws for a connected socket and keeps the
        /// receive array. It tries the option only when connected and the size exceeds 2048,
        /// ignores failures, and always stores the size for ApplySocketOptions to reuse on the next
        /// connection. For example, 1024 is stored but never set on a socket.
        /// </summary>
        public void ApplyReceiveBufferSize(int size)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.Connected)
                {
                    try
                    {
                        if (size > 2048)
                        {
                            socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, size);
                        }
                    }
                    catch
                    {
                    }
                }

                receiveBufferSize = size;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public int GetReceiveBufferSize()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return receiveBufferSize;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Follows the same rules as ApplyReceiveBufferSize for the send side. Sizes of 2048 or
        /// less are recorded only, and socket errors are ignored.
        /// </summary>
        public void ApplySendBufferSize(int size)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.Connected)
                {
                    try
                    {
                        if (size > 2048)
                        {
                            socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, size);
                        }
                    }
                    catch
                    {
                    }
                }

                sendBufferSize = size;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public int GetSendBufferSize()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return sendBufferSize;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Takes effect only in the connected state and is not stored, so a value set while
        /// disconnected is lost. Socket errors become code 202 with the original message appended.
        /// </summary>
        public void SetOutOfBandInline(bool enabled)
        {
            string message;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (this.IsConnectedState())
                {
                    try
                    {
                        socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.OutOfBandInline, enabled ? 1 : 0);
                    }
                    catch (Exception ex)
                    {
                        message = "Could not set OutOfBand: " + ex.Message;
                        throw new CodedException(202, message);
                    }
                }
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Reports false whenever not in the connected state, whatever earlier calls requested.
        /// </summary>
        public bool GetOutOfBandInline()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (this.IsConnectedState())
                {
                    // Reads at Socket level, the same level SetOutOfBandInline writes at, so
                    // the two report the same option.
                    return !((int)socket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.OutOfBandInline) == 0);
                }

                return false;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Maps the flag to a LingerOption: enabled with lingerTime 0 gives (false, 0); enabled
        /// with lingerTime 5 gives (true, 5); disabled gives (true, 0), a zero-timeout linger that
        /// makes Close reset the connection. Socket errors are swallowed and the flag is stored
        /// either way.
        /// </summary>
        public void SetLingerEnabled(bool enabled)
        {
            LingerOption linger;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.Connected)
                {
                    try
                    {
                        linger = null;
                        if (enabled)
                        {
                            if (lingerTime == 0)
                            {
                                linger = new LingerOption(false, 0);
                            }
                            else
                            {
                                linger = new LingerOption(true, lingerTime);
                            }
                        }
                        else
                        {
                            linger = new LingerOption(true, 0);
                        }

                        socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Linger, linger);
                    }
                    catch
                    {
                    }
                }

                lingerEnabled = enabled;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public bool GetLingerEnabled()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return lingerEnabled;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Stores the seconds, then reapplies the current enabled flag so that a connected socket
        /// picks up the new time at once.
        /// </summary>
        public void SetLingerTime(int seconds)
        {
            lingerTime = seconds;
            SetLingerEnabled(lingerEnabled);
        }

        public int GetLingerTime()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return lingerTime;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Applies keep-alive to a connected socket and stores the flag for ApplySocketOptions.
        /// Errors from the socket call are swallowed.
        /// </summary>
        public void SetKeepAliveEnabled(bool enabled)
        {
            byte[] values;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.Connected)
                {
                    try
                    {
                        // The IOControl path is taken only when enabling with at least one tuning
                        // value set. The other value falls back to 7200000 or 1000.
                        if (enabled && (keepAliveTime > 0 || keepAliveInterval > 0))
                        {
                            values = new byte[12];
                            // Three 32-bit values in BitConverter's machine byte order: on/off,
                            // time, interval. On this branch the first is always 1. For example,
                            // keepAliveTime 30000 with interval 0 sends 1, 30000, 1000.
                            BitConverter.GetBytes(enabled ? (uint)1 : (uint)0).CopyTo(values, 0);
                            BitConverter.GetBytes(keepAliveTime > 0 ? (uint)keepAliveTime : (uint)7200000).CopyTo(values, 4);
                            BitConverter.GetBytes(keepAliveInterval > 0 ? (uint)keepAliveInterval : (uint)1000).CopyTo(values, 8);
                            socket.IOControl(IOControlCode.KeepAliveValues, values, (byte[])null);
                        }
                        else
                        {
                            // With no tuning values, or when disabling, only the plain KeepAlive
                            // flag is set, leaving the OS timings in place.
                            socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, enabled ? 1 : 0);
                        }
                    }
                    catch
                    {
                    }
                }

                keepAliveEnabled = enabled;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public bool GetKeepAliveEnabled()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return keepAliveEnabled;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Enables keep-alive when either the new time or the stored interval is positive;
        /// otherwise it keeps the current flag. For example, SetKeepAliveTime(5000) turns it on,
        /// while a later SetKeepAliveTime(0) with interval 0 leaves it on. The nested setter
        /// re-enters the same Monitor, which is allowed.
        /// </summary>
        public void SetKeepAliveTime(int time)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                keepAliveTime = time;
                SetKeepAliveEnabled(!(time <= 0 && keepAliveInterval <= 0) || keepAliveEnabled);
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public int GetKeepAliveTime()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return keepAliveTime;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Uses the same rule as SetKeepAliveTime, with the new interval and the stored time.
        /// </summary>
        public void SetKeepAliveInterval(int interval)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                keepAliveInterval = interval;
                SetKeepAliveEnabled(!(keepAliveTime <= 0 && interval <= 0) || keepAliveEnabled);
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public int GetKeepAliveInterval()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return keepAliveInterval;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Sets the Tcp-level Debug option when connected and swallows errors. The flag is stored
        /// so that ApplySocketOptions sets it on the next socket.
        /// </summary>
        public void SetDebugEnabled(bool enabled)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null && socket.Connected)
                {
                    try
                    {
                        socket.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.Debug, enabled);
                    }
                    catch
                    {
                    }
                }

                debugEnabled = enabled;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        public bool GetDebugEnabled()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                return debugEnabled;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Applies to the socket only in the connected state, but blockingMode is always stored.
        /// ApplySocketOptions sets it first on each new connection.
        /// </summary>
        public void SetBlocking(bool blocking)
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (this.IsConnectedState())
                {
                    socket.Blocking = blocking;
                }

                blockingMode = blocking;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Any existing socket, connected or not, answers for itself. blockingMode is used only
        /// when there is no socket.
        /// </summary>
        public bool GetBlocking()
        {
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                if (socket != null)
                {
                    return socket.Blocking;
                }

                return blockingMode;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// True when HasData reports buffered data. Dispatch's error path uses it to decide between
        /// resumePending and Disconnect.
        /// </summary>
        public bool IsReady()
        {
            return this.HasData();
        }

        /// <summary>
        /// Starts one read into free buffer space. The read comes either from activeStream
        /// synchronously or from the socket through BeginReceive, whose completion lands in
        /// OnReceive.
        /// </summary>
        public override void Dispatch()
        {
            int count;
            byte[] target;
            int offset, decoded;
            // hasNewData gates reads, so at most one read is started until it is set again.
            if (!hasNewData)
            {
                return;
            }

            // With no free space nothing is read and hasNewData stays set, so a later Dispatch
            // call tries again.
            count = GetFreeSpace();
            if (count > 0)
            {
                // Cleared before starting the read, so repeated Dispatch calls do not start a
                // second read while this one is outstanding.
                hasNewData = false;
                target = buffer;
                offset = writePos;
                // When a stream is active and writable, bytes come from it instead of the socket,
                // starting at writePos. The owner is told about them with 1, writePos advances
                // through WrapIndex, hasNewData is set so the next call keeps reading, and Process
                // runs.
                if (activeStream != null)
                {
                    if (activeStream.IsWritable())
                    {
                        decoded = activeStream.ReadStream(target, offset, count);
                        owner.OnSocketData(1, target, offset, decoded);
                        writePos = this.WrapIndex(writePos, decoded);
                        hasNewData = true;
                        Process();
                        return;
                    }

                    // Otherwise the socket read goes into overflowBuffer from offset 0 over its
                    // whole length, leaving the main buffer untouched.
                    target = overflowBuffer;
                    offset = 0;
                    count = overflowBuffer.Length;
                }

                try
                {
                    // The socket itself is the async state. OnReceive compares it with the current
                    // socket to discard a completion that belongs to a closed socket.
                    socket.BeginReceive(target, offset, count, SocketFlags.None, receiveCallback, socket);
                }
                catch (Exception ex)
                {
                    // A failed BeginReceive is reported through OnFault. If isBlocked is set and
                    // data is still buffered, resumePending is set instead of disconnecting;
                    // otherwise Disconnect runs. Errors from either step are swallowed.
                    this.OnFault(new CodedException(ex));
                    try
                    {
                        if (isBlocked && this.IsReady())
                        {
                            resumePending = true;
                        }
                        else
                        {
                            Disconnect(false, false);
                        }
                    }
                    catch
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Silently does nothing for null or empty data or when not connected. Otherwise it sends
        /// synchronously with the OutOfBand flag and wraps failures in code 0.
        /// </summary>
        public void SendUrgentData(byte[] data)
        {
            if (data == null || data.Length <= 0 || !this.IsConnectedState())
            {
                return;
            }

            try
            {
                socket.Send(data, 0, data.Length, SocketFlags.OutOfBand);
            }
            catch (Exception ex)
            {
                string message = "Error sending TCP urgent data: " + ex.Message;
                throw new CodedException(0, message);
            }
        }

        /// <summary>
        /// Sends data in chunks until count reaches 0, or after one chunk when wait is false.
        /// Before each chunk it optionally waits for writability and calls WaitForRate. A
        /// would-block error hands off to WaitForWritable, and any other error closes the
        /// connection and rethrows.
        /// </summary>
        public override void SendRaw(byte[] data, int offset, int count, int mode, bool wait)
        {
            // extraValue accumulates the bytes this call sends, starting from zero.
            extraValue = 0;
            try
            {
                // isAborted and workerThread mark a send in progress. ResumeTransfer waits on them
                // before shutting the send side, unless it runs on this same thread. Both are
                // reset in the outer finally.
                isAborted = true;
                workerThread = RuntimeHelper.CurrentThread();
                // The socket at entry. If ResumeTransfer or Flush replaces socket, the check below
                // ends the send with code 1117.
                Socket startSocket = socket;
                while (count > 0)
                {
                    int sent;
                    byte[] sentData;
                    CodedException error;
                    TcpConnection.PendingSend pending;
                    object lockObject;
                    Monitor.Enter(lockObject = SyncObject);
                    try
                    {
                        // With wait set, this polls for writability in 1 ms slices and yields
                        // through owner.WaitStep between polls. It stops on a pending error, when the
                        // socket is closed, or when the socket was replaced after the send began.
                        while (pendingError == null && wait != false && socket != null && (object)startSocket == (object)socket && !socket.Poll(1000, SelectMode.SelectWrite))
                        {
                            owner.WaitStep();
                        }

                        if (pendingError != null)
                        {
                            throw pendingError;
                        }

                        // WaitForRate runs under the lock before each chunk, after the writability
                        // wait.
                        WaitForRate();
                        if ((object)startSocket != (object)socket || socket == null)
                        {
                            throw new CodedException(1117, "Action impossible while not connected.");
                        }
                    }
                    finally
                    {
                        Monitor.Exit(lockObject);
                    }

                    try
                    {
                        // Send may accept fewer than count bytes, and the loop then advances
                        // offset and count. For example, 100 bytes with 40 accepted leaves offset
                        // 40 and count 60 for the next pass.
                        sent = socket.Send(data, offset, count, SocketFlags.None);
                        owner.OnDataDelivered(sent);
                        // Mode 1 skips HandleData. Other modes hand on the bytes just sent, copied
                        // from offset when only part of the array went out. When sent equals
                        // data.Length, offset must be 0, so the original array is passed
                        // unchanged.
                        if (mode != 1)
                        {
                            if (sent < data.Length)
                            {
                                sentData = BufferUtil.CopyRange(data, offset, sent);
                            }
                            else
                            {
                                sentData = data;
                            }

                            HandleData(sent, sentData);
                        }

                        extraValue += sent;
                        offset += sent;
                        count -= sent;
                        // windowStart and byteCount are updated under the lock after every
                        // successful chunk.
                        Monitor.Enter(lockObject = SyncObject);
                        try
                        {
                            windowStart = TimeHelper.UnixTimeMillis();
                            byteCount += sent;
                        }
                        finally
                        {
                            Monitor.Exit(lockObject);
                        }

                        // Without wait only one Send is made, so extraValue may end below the
                        // requested count.
                        if (!wait)
                        {
                            break;
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any error other than SocketException code 10035 ends the send. isAborted
                        // is cleared first so that ResumeTransfer does not wait on this thread. If
                        // still connected, the socket is closed and OnClosed reported, and the
                        // wrapped error is then rethrown.
                        if (!(ex is SocketException && ((SocketException)ex).ErrorCode == 10035))
                        {
                            error = new CodedException(ex);
                            Monitor.Enter(lockObject = SyncObject);
                            try
                            {
                                this.isAborted = false;
                                if (socket != null && socket.Connected)
                                {
                                    this.ResumeTransfer();
                                    OnClosed(error);
                                }
                            }
                            finally
                            {
                                Monitor.Exit(lockObject);
                            }

                            throw error;
                        }

                        // For code 10035, a WaitForWritable item is queued with this socket.
                        // Without wait, the caller gets code 135 at once. Otherwise this thread
                        // loops on owner.WaitStep until skipWriteCheck turns true, then clears it
                        // and retries the send.
                        Monitor.Enter(lockObject = SyncObject);
                        try
                        {
                            pending = new TcpConnection.PendingSend(socket, wait);
                            ThreadPool.QueueUserWorkItem(writeWaitCallback, pending);
                            if (!wait)
                            {
                                throw new CodedException(135, "Operation would block.");
                            }

                            while (!skipWriteCheck)
                            {
                                try
                                {
                                    owner.WaitStep();
                                }
                                catch (Exception waitError)
                                {
                                    // Clearing WaitForWrite tells the worker that no sender is
                                    // waiting. It then restarts the idle timer each pass and calls
                                    // OnDisconnected once the socket is writable.
                                    pending.WaitForWrite = false;
                                    throw waitError;
                                }
                            }

                            skipWriteCheck = false;
                        }
                        finally
                        {
                            Monitor.Exit(lockObject);
                        }
                    }
                }

                // Set once all requested bytes are out. Both WaitForWritable's loop and the wait
                // loop above stop while it is true.
                skipWriteCheck = true;
            }
            finally
            {
                isAborted = false;
                workerThread = null;
            }
        }

        /// <summary>
        /// Starts a connection from the stored settings. It resets error state and buffer
        /// positions, requires a resolved remote address, picks or creates the socket, and either
        /// queues ConnectWorker or completes at once.
        /// </summary>
        protected override void Flush()
        {
            owner.currentError = null;
            // Read, scan and write positions and connState restart at zero for the new connection.
            this.writePos = this.scanPos = this.readPos = 0;
            connState = 0;
            if (remoteAddress == null)
            {
                throw new CodedException(102, "The RemoteHost address is invalid.");
            }

            if (localAddress == null)
            {
                localAddress = this.ipv6Enabled ? IPAddress.IPv6Any : IPAddress.Any;
            }

            // A socket placed in pendingSocket is used in preference to a new one. A new socket
            // takes the remote address's family.
            if (pendingSocket != null)
            {
                socket = pendingSocket;
                pendingSocket = null;
            }
            else
            {
                socket = new Socket(remoteAddress.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
            }

            // Connecting happens on the thread pool, with the socket as the token. A socket that
            // is already connected goes straight to CompleteConnect on this thread.
            if (!socket.Connected)
            {
                ThreadPool.QueueUserWorkItem(connectCallback, socket);
            }
            else
            {
                CompleteConnect(socket);
            }
        }

        /// <summary>
        /// Thread-pool body that binds and connects the socket queued by Flush, storing any failure
        /// in pendingError for CompleteConnect to report.
        /// </summary>
        private void ConnectWorker(object state)
        {
            bool bound;
            int port;
            Exception error;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);
            try
            {
                // Flush or ResumeTransfer may have replaced the socket since this item was queued.
                // A stale item returns without touching anything.
                if (state != socket)
                {
                    return;
                }

                connecting = true;
            }
            finally
            {
                Monitor.Exit(lockObject);
            }

            try
            {
                if (!socket.Connected)
                {
                    // With no LocalPort and IsEnabled true, ports up to 999 are tried, starting at
                    // 512 plus the millisecond clock modulo 300, which is between 512 and 811.
                    // Each failed Bind calls owner.OnDataDelivered(0). For example, a remainder of
                    // 250 starts at 762 and tries at most 238 ports.
                    if (this.localPort == 0 && this.IsEnabled())
                    {
                        bound = false;
                        port = 512 + (int)(TimeHelper.UnixTimeMillis() % 300L);
                        while (!bound && port < 1000)
                        {
                            try
                            {
                                socket.Bind(new IPEndPoint(localAddress, port));
                                bound = true;
                            }
                            catch (SocketException)
                            {
                                owner.OnDataDelivered(0);
                            }

                            port = port + 1;
                        }

                        // When no port could be bound, the error stays in pendingError. That skips
                        // Connect and makes CompleteConnect take its failure branch.
                        if (!bound)
                        {
                            pendingError = new CodedException(5001, "All addresses are in use at this moment.");
                        }
                    }
                    else
                    {
                        try
                        {
                            // Otherwise LocalPort is bound on localAddress, where 0 lets the OS
                            // choose.
                            socket.Bind(new IPEndPoint(localAddress, this.localPort));
                        }
                        catch (Exception bindError)
                        {
                            error = bindError;
                            // A bind failure is ignored only when LocalPort is 0 and
                            // ChannelState.E() returns true; Connect then still runs.
                            if (!ChannelState.E() || this.localPort != 0)
                            {
                                pendingError = new CodedException(error, 5001, "Could not bind to LocalPort.");
                            }
                        }
                    }

                    if (pendingError == null)
                    {
                        try
                        {
                            // A blocking connect on this worker thread. A failure is recorded as
                            // code 700 with the exception's message.
                            socket.Connect(new IPEndPoint(remoteAddress, this.remotePort));
                        }
                        catch (Exception connectError)
                        {
                            error = connectError;
                            pendingError = new CodedException(error, 700, "Connection failed: " + error.Message);
                        }
                    }
                }

                // CompleteConnect runs in both outcomes and decides by socket.Connected. Anything
                // thrown here is swallowed, since the method runs as a thread-pool item.
                CompleteConnect(socket);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Copies stored settings onto a newly connected socket, setting blocking mode first. Each
        /// option is tried on its own so that one failure does not stop the rest. Where setting
        /// fails, the socket's current value is read back into the field, so the getters report
        /// what the socket uses. Buffer sizes of 2048 or less leave the OS value.
        /// </summary>
        private void ApplySocketOptions()
        {
            socket.Blocking = blockingMode;
            try
            {
                socket.SetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.Debug, debugEnabled ? 1 : 0);
            }
            catch
            {
                try
                {
                    debugEnabled = (int)socket.GetSocketOption(SocketOptionLevel.Tcp, SocketOptionName.Debug) == 1;
                }
                catch
                {
                }
            }

            try
            {
                // Monitor locks are reentrant, so calling this locking setter while
                // CompleteConnect holds SyncObject does not block.
                SetKeepAliveEnabled(keepAliveEnabled);
            }
            catch
            {
                try
                {
                    keepAliveEnabled = (int)socket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive) == 1;
                }
                catch
                {
                }
            }

            try
            {
                if (receiveBufferSize > 2048)
                {
                    socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer, receiveBufferSize);
                }
            }
            catch
            {
                try
                {
                    receiveBufferSize = (int)socket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveBuffer);
                }
                catch
                {
                }
            }

            try
            {
                if (sendBufferSize > 2048)
                {
                    socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendBuffer, sendBufferSize);
                }
            }
            catch
            {
                try
                {
                    sendBufferSize = (int)socket.GetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendBuffer);
                }
                catch
                {
                }
            }

            // Uses the same flag-to-LingerOption mapping as SetLingerEnabled. A failure here
            // leaves the OS default and is ignored.
            LingerOption linger = null;
            try
            {
                if (lingerEnabled)
                {
                    if (lingerTime == 0)
                    {
                        linger = new LingerOption(false, 0);
                    }
                    else
                    {
                        linger = new LingerOption(true, lingerTime);
                    }
                }
                else
                {
                    linger = new LingerOption(true, 0);
                }

                socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Linger, linger);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Tears down the current socket in order: receive shutdown, a wait for any send running on
        /// another thread, send shutdown, Close. It then nulls socket and resets positions and
        /// connState. Each step's error goes to OnFault without stopping the later steps. Nulling
        /// socket is what makes SendRaw, OnReceive and WaitForWritable treat the connection as
        /// gone.
        /// </summary>
        protected override void ResumeTransfer()
        {
            Exception error;
            hasNewData = flushOnChange = false;
            if (socket != null)
            {
                // Shutdown is skipped for a socket that ConnectWorker is still connecting; such a
                // socket is only closed.
                if (!(connecting && !socket.Connected))
                {
                    try
                    {
                        socket.Shutdown(SocketShutdown.Receive);
                    }
                    catch (Exception receiveError)
                    {
                        error = receiveError;
                        this.OnFault(new CodedException(error));
                    }

                    // Waits while another thread is inside SendRaw and connState is neither 0 nor
                    // 2, so the send side is not shut under it. The thread check keeps SendRaw's
                    // own error path from waiting on itself.
                    while (isAborted && connState != 0 && connState != 2 && (object)workerThread != (object)RuntimeHelper.CurrentThread())
                    {
                        owner.WaitStep();
                    }

                    try
                    {
                        socket.Shutdown(SocketShutdown.Send);
                    }
                    catch (Exception sendError)
                    {
                        error = sendError;
                        this.OnFault(new CodedException(error));
                    }
                }

                try
                {
                    socket.Close();
                }
                catch (Exception closeError)
                {
                    error = closeError;
                    this.OnFault(new CodedException(error));
                }

                socket = null;
            }

            this.writePos = this.scanPos = this.readPos = 0;
            connState = 0;
        }

        /// <summary>
        /// Thread-pool lookup for SetLocalHost. The first returned address is kept unless one
        /// matches the preferred family, which then wins. For example, with ipv6Enabled false and a
        /// list holding an IPv6 address then an IPv4 one, the IPv4 address is used. Failures,
        /// including an empty list, go to owner.currentError; the token is cleared and waiters are
        /// pulsed in both cases.
        /// </summary>
        private void ResolveLocalHost(object token)
        {
            IPHostEntry entry;
            int index;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);
            try
            {
                // A lookup whose SetLocalHost call has already given up or been superseded is
                // discarded.
                if (token != localResolveToken)
                {
                    return;
                }

                try
                {
                    entry = Dns.GetHostEntry(localHost);
                    localAddress = entry.AddressList[0];
                    index = 0;
                    while (index < entry.AddressList.Length)
                    {
                        if (entry.AddressList[index].AddressFamily == (ipv6Enabled ? AddressFamily.InterNetworkV6 : AddressFamily.InterNetwork))
                        {
                            localAddress = entry.AddressList[index];
                            break;
                        }

                        index = index + 1;
                    }
                }
                catch (Exception ex)
                {
                    owner.currentError = new CodedException(ex);
                }

                this.localResolveToken = null;
                RuntimeHelper.PulseAll(SyncObject);
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Uses the same address selection as ResolveLocalHost for remoteHost. On failure,
        /// remoteAddress keeps the null that SetRemoteHost set and the error goes to
        /// owner.currentError. remoteResolveToken is left for SetRemoteHost's finally to clear.
        /// </summary>
        private void ResolveRemoteHost(object token)
        {
            IPHostEntry entry;
            int index;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);
            try
            {
                if (token != remoteResolveToken)
                {
                    return;
                }

                try
                {
                    entry = Dns.GetHostEntry(remoteHost);
                    remoteAddress = entry.AddressList[0];
                    index = 0;
                    while (index < entry.AddressList.Length)
                    {
                        if (entry.AddressList[index].AddressFamily == (ipv6Enabled ? AddressFamily.InterNetworkV6 : AddressFamily.InterNetwork))
                        {
                            remoteAddress = entry.AddressList[index];
                            break;
                        }

                        index = index + 1;
                    }
                }
                catch (Exception ex)
                {
                    owner.currentError = new CodedException(ex);
                }

                RuntimeHelper.PulseAll(SyncObject);
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Completion of Dispatch's BeginReceive on a pool thread. It finishes the read under the
        /// lock and passes the byte count to CommitWrite.
        /// </summary>
        private void OnReceive(IAsyncResult result)
        {
            int received;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);
            try
            {
                try
                {
                    // Applies the owner's culture names to this pool thread, so culture-sensitive
                    // work in the handlers below uses the owner's settings. An invalid name is
                    // ignored.
                    if (!BufferUtil.IsEmpty(owner.GetUICultureName()))
                    {
                        System.Threading.Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(owner.GetUICultureName());
                    }

                    if (!BufferUtil.IsEmpty(owner.GetCultureName()))
                    {
                        System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo(owner.GetCultureName());
                    }
                }
                catch
                {
                }

                // A completion for a socket that has since been replaced or closed is dropped
                // without touching the buffer.
                if (result.AsyncState != socket)
                {
                    return;
                }

                received = 0;
                try
                {
                    received = socket.EndReceive(result);
                }
                catch (Exception ex)
                {
                    // When CanReceive is true, the listed socket error codes are dropped and
                    // handled like a zero-byte read, unless isAborted marks a send in progress.
                    // Any other error is stored in pendingError, which SendRaw rethrows on its
                    // next chunk.
                    if (CanReceive())
                    {
                        if (ex is SocketException)
                        {
                            switch (((SocketException)ex).ErrorCode)
                            {
                                case 995:
                                case 10052:
                                case 10053:
                                case 10054:
                                    if (!isAborted)
                                    {
                                        ex = null;
                                    }

                                    break;
                            }
                        }
                    }

                    if (ex != null)
                    {
                        pendingError = new CodedException(ex);
                    }
                }

                // CommitWrite receives 0 when EndReceive failed.
                CommitWrite(received);
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Pool-thread helper queued by SendRaw after a would-block error. It waits until the
        /// socket it was given is writable, sets skipWriteCheck, and wakes SyncObject waiters. When
        /// no sender is waiting, it also restarts the idle timer and calls OnDisconnected.
        /// </summary>
        private void WaitForWritable(object state)
        {
            TcpConnection.PendingSend pending = (TcpConnection.PendingSend)state;
            object target = pending.Socket;
            object lockObject;
            Monitor.Enter(lockObject = SyncObject);

            try
            {
                // Each pass polls writability for 1 ms, then calls RuntimeHelper.WaitOn with 10.
                // It returns without signalling once the socket is gone or replaced.
                while (!skipWriteCheck)
                {
                    if (socket == null || target != socket)
                    {
                        return;
                    }

                    try
                    {
                        skipWriteCheck = socket.Poll(1000, SelectMode.SelectWrite);
                        RuntimeHelper.WaitOn(SyncObject, 10);
                        // While no sender waits, each pass restarts the owner's idle timer with 1.
                        if (!pending.WaitForWrite)
                        {
                            owner.RestartIdleTimer(1);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }

                // The socket may have been replaced during the last pass, and the signal belongs
                // only to the socket the send started on.
                if (target != socket)
                {
                    return;
                }

                // skipWriteCheck true is the signal that SendRaw's wait loop watches for. PulseAll
                // wakes any thread waiting on SyncObject.
                skipWriteCheck = true;
                if (!pending.WaitForWrite)
                {
                    OnDisconnected();
                }

                RuntimeHelper.PulseAll(SyncObject);
            }
            finally
            {
                Monitor.Exit(lockObject);
            }
        }

        /// <summary>
        /// Finishes a connect attempt under the lock. A connected socket gets the stored options,
        /// connState 1, and skipWriteCheck and hasNewData set, so writes are not held and the next
        /// Dispatch reads; Finish follows, and Process runs only if state is still the current
        /// socket. A failed attempt resets state, passes pendingError to FinishWithError, and
        /// clears it so it cannot fail a later attempt. Exceptions are swallowed.
        /// </summary>
        private void CompleteConnect(object state)
        {
            try
            {
                object lockObject;
                Monitor.Enter(lockObject = SyncObject);
                try
                {
                    connecting = false;
                    if (socket != null && socket.Connected)
                    {
                        this.ApplySocketOptions();
                        connState = 1;
                        skipWriteCheck = hasNewData = true;
                        this.Finish();
                        if (state != socket)
                        {
                            return;
                        }

                        Process();
                    }
                    else
                    {
                        ResetState();
                        FinishWithError(pendingError);
                        pendingError = null;
                    }

                    RuntimeHelper.PulseAll(SyncObject);
                }
                finally
                {
                    Monitor.Exit(lockObject);
                }
            }
            catch
            {
            }
        }
        #endregion
    }

    /// <summary>
    /// Routes each event hook of the connection to the ChannelBase given to the constructor, which
    /// also serves as the base class's timeout provider.
    /// </summary>
    internal sealed class EventRelayConnection : TcpConnection
    {
        #region Fields

        private ChannelBase channel;

        #endregion

        #region Constructors and Destructors

        public EventRelayConnection(ChannelBase parent, Socket acceptedSocket, object state)
            : base(parent, acceptedSocket, state)
        {
            this.channel = parent;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Each override is a one-line forward; the channel decides what the event means.
        /// </summary>
        public override void OnFailure(CodedException error)
        {
            this.channel.OnConnectFailed(error);
        }

        /// <summary>
        /// Reached from SendRaw's error path after the socket has been closed.
        /// </summary>
        public override void OnClosed(CodedException error)
        {
            this.channel.OnConnectionClosed(error);
        }

        /// <summary>
        /// Forwards a chunk and its last flag to the channel's HandleData.
        /// </summary>
        public override void SendChunk(byte[] data, bool last)
        {
            this.channel.HandleData(data, last);
        }

        /// <summary>
        /// Receives every error that Dispatch and ResumeTransfer report through OnFault.
        /// </summary>
        public override void OnFault(CodedException error)
        {
            this.channel.OnSocketError(error);
        }

        /// <summary>
        /// Called by WaitForWritable when a socket became writable with no sender waiting.
        /// </summary>
        public override void OnDisconnected()
        {
            this.channel.OnRemoteClosed();
        }

        /// <summary>
        /// SendRaw calls this with the bytes just sent, and it reaches the channel's OnReceived.
        /// </summary>
        public override void HandleData(int count, byte[] data)
        {
            this.channel.OnReceived(count, data);
        }

        #endregion
    }
}
