/*
 * Buffers bytes received from a socket in a ring buffer and hands them on in chunks: as text
 * lines, as pieces ending in a delimiter pattern, or as whatever is buffered, capped by a chunk
 * size and a byte limit. Received bytes enter through CommitWrite or ReadBytes, which advance
 * writePos and call Process. ProcessBuffer then scans ahead from scanPos, moves readPos past each
 * chunk it hands to SendChunk and reports the length to the owner. Outgoing data goes through
 * DispatchWrite either to an attached stream sink or to SendRaw, which, like Dispatch, Flush and
 * ResumeTransfer, subclasses must supply. Shared state is guarded by base.SyncObject, which is
 * pulsed to wake waiting threads.
 */
using System;
using System.Threading;
using System.Diagnostics;
using System.Net.Sockets;

namespace PaymentGateway {
internal abstract class BufferedSocketBase : ChannelState, IStreamReader {

    // Connection states
    private const int wstIdle = 0;
    /// <summary>
    /// connState becomes wstClosing when a receive yields no bytes, or at end of stream on a secure
    /// channel; ProcessBuffer then drains what is left and closes.
    /// </summary>
    private const int wstConnected = 1;
    private const int wstClosing = 2;

    /// <summary>
    /// 0 when Disconnect was asked to wait for receive, 1 otherwise; in mode 0 Finish pulses
    /// waiters and FinishWithError records the first error on the owner.
    /// </summary>
    private int disconnectMode;

    private bool isFlagged;

    protected ITimeoutProvider owner = null;

    protected Socket socket = null;                                          // The connection socket itself

    protected Socket pendingSocket = null;

    /// <summary>
    /// One-shot permission for a non-blocking write: DispatchWrite clears it on every call, and
    /// Disconnect clears it too.
    /// </summary>
    protected bool skipWriteCheck = false;

    protected bool blockingMode = true;

    protected int extraValue = 0;

    protected bool flushOnChange = true;

    protected byte[] buffer = null;                                // Socket Data receive buffer

    /// <summary>
    /// Start of the bytes not yet delivered; ProcessBuffer sets it to scanPos after each delivered
    /// chunk.
    /// </summary>
    protected int readPos = 0;

    /// <summary>
    /// How far parsing has looked; it runs ahead of readPos during a line or pattern search so the
    /// next pass resumes where the last one stopped.
    /// </summary>
    protected int scanPos = 0;

    /// <summary>
    /// Where the next received byte is stored; readPos == writePos means the buffer is empty.
    /// </summary>
    protected int writePos = 0;

    protected int connState = 0;

    /// <summary>
    /// Set by CommitWrite when received bytes are stored; AttachStream reads it to decide whether
    /// to dispatch at once.
    /// </summary>
    protected bool hasNewData = false;

    protected bool isAborted = false;

    protected System.Threading.Thread workerThread = null;

    protected CodedException pendingError = null;

    protected bool isBlocked = false;

    protected bool resumePending = false;

    protected bool canReceive = true;

    private bool isEnabled = false;

    private bool isQuiet = false;

    private bool isHalted = false;

    private int maxChunkSize = 2048;

    private int limitBytes = 0;

    /// <summary>
    /// Byte that ended the last line from ReadLine, or -1; after a CR, ProcessBuffer drops a
    /// directly following LF so CR LF counts as one terminator.
    /// </summary>
    private int lastLineTerminator = -1;

    protected long byteCount = 0;                      // The total number of bytes that have been received yet

    private long rateLimit = 0;                      // The maximum transfer rate

    private long measureStart = 0;

    /// <summary>
    /// measureStart, windowStart and byteCount are all reset by GetCurrentRate once more than 60
    /// seconds have passed since windowStart.
    /// </summary>
    protected long windowStart = 0;

    /// <summary>
    /// Reentrancy guard so only one ProcessBuffer pass delivers data at a time.
    /// </summary>
    private bool isDispatching = false;

    private byte[] pattern = ChannelState.EmptyBytes;             // A delimiter to look for if we're waiting for data

    private bool isSecure = false;

    private bool keepAlive = false;

    /// <summary>
    /// When true, the next bytes passed to CommitWrite are read from buffer at readPos rather than
    /// from overflowBuffer.
    /// </summary>
    protected bool hasRawCopy = false;

    /// <summary>
    /// Set when a stream is detached or end of stream arrives; the next CommitWrite moves
    /// overflowBuffer bytes into the ring buffer and clears the stream state.
    /// </summary>
    protected bool needsFlush = false;

    protected IStreamSink activeStream = null;                // A stream that we can redirect incoming data to

    protected byte[] overflowBuffer = null;

    public BufferedSocketBase(ITimeoutProvider c, Socket s, object o)
        : base(o) {
        owner = c;
        pendingSocket = s;
        // GetFreeSpace always leaves one slot free, so at most 65536 unconsumed bytes fit, which
        // is also the largest allowed chunk size.
        buffer = new byte[65537];
    }

    public void ReplaceSocket(object o) {
        // Closes at once without a timeout, so OnClosed fires before the new socket is only stored
        // as pending.
        Disconnect(false, false);
        socket = null;
        pendingSocket = (Socket)o;
    }

    public object GetSocket() {
        return socket;
    }

    public void SetFlushOnChange(bool b) {
        lock (base.SyncObject) {
            flushOnChange = b;

            // Turning delivery back on runs Process so data held back while it was off is handed
            // on.
            if (b)
                Process();
        }
    }

    public bool IsEnabled() {
        return isEnabled;
    }

    public void SetEnabled(bool b) {
        isEnabled = b;
    }

    public bool IsQuiet() {
        return isQuiet;
    }

    public void SetQuiet(bool b) {
        isQuiet = b;
    }

    public bool IsHalted() {
        return isHalted;
    }

    public void SetHalted(bool b) {
        lock (base.SyncObject) {
            isHalted = b;

            // Changing the framing mode reprocesses already buffered bytes under the new rule;
            // SetPattern, SetMaxChunkSize and SetLimitBytes do the same.
            if (flushOnChange)
                Process();
        }
    }

    public byte[] GetPattern() {
        lock (base.SyncObject) {
            return pattern;
        }
    }

    public void SetPattern(byte[] value) {
        lock (base.SyncObject) {
            pattern = value;

            if (flushOnChange)
                Process();
        }
    }

    public int GetMaxChunkSize() {
        lock (base.SyncObject) {
            return maxChunkSize;
        }
    }

    public void SetMaxChunkSize(int value) {
        lock (base.SyncObject) {
            // Clamped to the most the ring can hold; for example, 100000 becomes 65536.
            if (value >= buffer.Length)
                value = buffer.Length - 1;

            maxChunkSize = value;

            if (flushOnChange)
                Process();
        }
    }

    public int GetLimitBytes() {
        lock (base.SyncObject) {
            return limitBytes;
        }
    }

    public void SetLimitBytes(int value) {
        lock (base.SyncObject) {
            limitBytes = value;

            if (flushOnChange)
                Process();
        }
    }

    public bool IsBlocked() {
        return isBlocked;
    }



    public void SetBlocked(bool enabled) {
        // Clearing resumePending cancels the disconnect that ProcessBuffer would otherwise run
        // once the buffer drains.
        resumePending = false;
        isBlocked = enabled;
    }



    public int GetExtraValue() {
        return extraValue;
    }

    public bool IsFlagged() {
        return isFlagged;
    }



    public void SetFlagged(bool enabled) {
        isFlagged = enabled;
    }



    public long GetRateLimit() {
        return rateLimit;
    }



    public void SetRateLimit(long value) {
        rateLimit = value;
    }



    public bool CanReceive() {
        return canReceive;
    }



    public void SetCanReceive(bool enabled) {
        canReceive = enabled;
    }




    public void Process() {
        ProcessBuffer(true);
    }

    public void Disconnect(bool useTimeout, bool waitForReceive) {
        if (useTimeout) {
            // With a timeout, pending output is flushed first; in wait-for-receive mode it then
            // steps the owner until connState reaches wstConnected, failing with 1120 if the
            // socket goes away.
            disconnectMode = waitForReceive ? 0 : 1;
            skipWriteCheck = false;

            try {
                Flush();

                if (disconnectMode == 0) {
                    while (!IsConnectedState()) {
                        if (socket == null)
                            throw new CodedException(1120, "Connection dropped by remote host.");

                        owner.WaitStep();
                    }
                }
            }
            catch (CodedException e) {
                // Computed before ResetState so OnClosed is raised only when the connection was
                // already closing with undelivered bytes; the exception is then rethrown to the
                // caller.
                bool waiting = connState == wstClosing && HasData();

                ResetState();

                if (waiting)
                    OnClosed(pendingError);

                throw e;
            }
        }
        else {
            // Without a timeout, the connection is reset and OnClosed is raised at once, unless no
            // socket is set.
            if (socket == null)
                return;

            ResetState();
            OnClosed(pendingError);
        }
    }

    public void Send(byte[] data) {
        SendBytes(data, 0, data.Length);
    }

    public void SendBytes(byte[] b, int o, int l) {

        lock (base.SyncObject) {
            if (socket == null)
                throw new CodedException(1117, "Action impossible while not connected.");
        }

        // Ordinary sends use flag 1 and follow blockingMode, so in non-blocking mode they need
        // skipWriteCheck.
        DispatchWrite(b, o, l, 1, blockingMode);
    }

    public void SendSegment(byte[] data, int offset, int length, int flags) {
        // Always passes blocking as true, so the would-block check never rejects it.
        DispatchWrite(data, offset, length, flags, true);
    }

    public void DispatchWrite(byte[] b, int o, int l, int f, bool blocking) {

        lock (base.SyncObject) {
            // A non-blocking write is refused with 135 unless skipWriteCheck was set just before;
            // either way the flag is consumed.
            if (!skipWriteCheck && !blocking)
                throw new CodedException(135, "Operation would block.");

            skipWriteCheck = false;
        }

        // The owner is told of every outgoing write with direction 0, while received bytes use 1.
        owner.OnSocketData(0, b, o, l);

        if (activeStream != null)
            activeStream.WriteStreamAt(b, o, l, f);

        else
            SendRaw(b, o, l, f, blocking);
    }

    /* <summary>
     * Copies data from the read buffer into the byte array that is passed.
     * </summary>
     * <param name="b">byte array that is destination for copied data</param>
     * <param name="l">The length of data that is to be copied</param>
     */
    protected void CopyFromBuffer(byte[] b, int l) {
        // When data wraps, the tail up to buffer.Length is copied first and then the rest from
        // index 0; with readPos 65530 and l 10, that is 7 bytes and then 3.
        if (writePos > readPos) {
            Array.Copy(buffer, readPos, b, 0, l);
        }
        else {
            if (readPos + l <= buffer.Length) {
                Array.Copy(buffer, readPos, b, 0, l);

            }
            else {
                Array.Copy(buffer, readPos, b, 0, buffer.Length - readPos);
                int n1 = l - (buffer.Length - readPos);
                Array.Copy(buffer, 0, b, buffer.Length - readPos, n1);

            }
        }
    }

    /// <summary>
    /// Scans for the delimiter s byte by byte from scanPos, needing s.Length bytes available at
    /// each candidate. It returns the bytes before the delimiter with init set to true, a full
    /// chunk of the size limit with init unchanged if the limit is reached first, or null when more
    /// data is needed.
    /// </summary>
    protected byte[] ReadUntilPattern(byte[] s, ref bool init) {
        int p = scanPos;
        int t = 0;
        int n1 = s.Length;
        byte[] r = null;


        int n2 = GetMaxChunkSize();
        if (GetLimitBytes() > 0)
            n2 = Math.Min(GetLimitBytes(), n2);

        while ((p = SeekPosition(scanPos, t, n1)) !=  -1) {
            scanPos = p;
            // The size limit is reached once scanPos is n2 bytes past readPos; those n2 bytes are
            // returned without a delimiter.
            if (n2 > 0 && WrapIndex(scanPos, -readPos) == n2) {
                r = new byte[n2];
                CopyFromBuffer(r, n2);
                break;
            }

            int n3 = scanPos;
            int i = 0;
            for (; i < n1 && buffer[n3] == s[i]; i++)
                n3 = WrapIndex(n3, 1);

            if (i == n1) {
                // Length up to the end of the match minus the delimiter; for "ab\r\n" at readPos 0
                // with pattern "\r\n", n3 is 4 and n4 is 2, and scanPos skips past the delimiter.
                int n4 = WrapIndex(n3, -readPos) - n1;
                r = new byte[n4];
                CopyFromBuffer(r, n4);
                scanPos = n3;
                init = true;
                break;
            }

            t = 1;
        }
        return r;
    }

    /// <summary>
    /// Returns i + j wrapped if at least n bytes lie between that index and writePos, else -1; with
    /// n = 0 it always returns the index.
    /// </summary>
    protected int SeekPosition(int i, int j, int n) {
        int t = WrapIndex(i, j);
        return (WrapIndex(writePos, -t) >= n) ? t : -1;
    }

    /// <summary>
    /// Wraps only once, so offsets must stay within ±buffer.Length.
    /// </summary>
    protected int WrapIndex(int n1, int n2) {
        int n3 = n1 + n2;

        if (n3 < 0)
            n3 += buffer.Length;

        else if (n3 >= buffer.Length)
            n3 -= buffer.Length;
        return n3;
    }

    /// <summary>
    /// Returns the bytes before the first CR or LF at or after scanPos, leaving scanPos just past
    /// the terminator, or null if none is buffered yet.
    /// </summary>
    protected byte[] ReadLine() {
        int t = scanPos, j = 0;
        byte[] b = null;

        while ((t = SeekPosition(scanPos, j, 1)) !=  -1) {
            scanPos = t;

            int e = buffer[scanPos];

            if (e == 10 || e == 13) {
                scanPos = WrapIndex(scanPos, 1);
                // Minus 1 drops the terminator itself from the returned line.
                int n = WrapIndex(scanPos, -readPos) - 1;
                b = new byte[n];
                CopyFromBuffer(b, n);

                this.lastLineTerminator = e;

                break;
            }
            j = 1;
        }

        return b;
    }

    /// <summary>
    /// A full chunk of min(maxChunkSize, limitBytes) is returned once that many bytes are buffered;
    /// below that, everything buffered is returned only when no pattern is set, so pattern mode
    /// waits for its delimiter.
    /// </summary>
    protected byte[] ReadAvailable() {
        int n1 = GetMaxChunkSize();
        int j = GetLimitBytes();
        if (j > 0)
            n1 = Math.Min(j, n1);

        if (n1 > 0 && WrapIndex(writePos, -readPos) >= n1) {
            byte[] b = new byte[n1];
            CopyFromBuffer(b, n1);
            scanPos = WrapIndex(readPos, n1);

            return b;
        }

        if (pattern.Length == 0) {
            j = WrapIndex(writePos, -readPos);
            byte[] b = new byte[j];
            CopyFromBuffer(b, j);
            scanPos = writePos;
            return b;
        }
        else
            return null;
    }

    /// <summary>
    /// Returns only contiguous space up to the buffer end, keeping one slot free so a full buffer
    /// never looks empty; with readPos 0 and writePos 65530, it is 6.
    /// </summary>
    protected int GetFreeSpace() {
        int n;
        if (writePos >= readPos) {
            n = buffer.Length - writePos;
            if (readPos == 0) {
                n--;
            }
        }
        else {
            n = readPos - writePos - 1;
        }
        return n;
    }

    protected bool HasData() {
        return readPos != writePos;
    }

    protected bool IsConnectedState() {
        lock (base.SyncObject) {
            return connState == wstConnected;
        }
    }

    /// <summary>
    /// An attached stream is flushed only while connected, then dropped with its overflow state;
    /// ResumeTransfer, a subclass hook, runs in every case.
    /// </summary>
    protected void ResetState() {

        lock (base.SyncObject) {
            if (activeStream != null) {
                if (connState != wstIdle && connState != wstClosing)
                    activeStream.Flush();

                activeStream = null;
                overflowBuffer = null;
                needsFlush = hasRawCopy = false;
            }

            ResumeTransfer();
        }
    }

    /// <summary>
    /// Ends a connection normally: waiters are woken in wait-for-receive mode, the owner gets a
    /// zero-length delivery, and OnDisconnected runs only if a socket is still set.
    /// </summary>
    protected void Finish() {
        if (disconnectMode == 0)
            RuntimeHelper.PulseAll(base.SyncObject);

        owner.OnDataDelivered(0);
        OnFailure(null);
        if (socket != null)
            OnDisconnected();

    }

    protected void FinishWithError(CodedException ex) {
        if (disconnectMode == 0) {
            // Only the first error is kept on the owner.
            if (owner.currentError == null)
                owner.currentError = ex;
        }

        OnFailure(ex);
        RuntimeHelper.PulseAll(base.SyncObject);
    }

    /// <summary>
    /// Blocks through owner.WaitStep until the measured rate drops to rateLimit or below. It returns at
    /// once when throttling is off.
    /// </summary>
    protected void WaitForRate() {
        // Example: 50000 bytes over 2500 ms measures 20000 bytes per second, so with rateLimit
        // 10000 this keeps waiting until enough time has passed.
        long n = GetCurrentRate();

        if (n <  0)
            return;

        while (n > rateLimit) {
            owner.WaitStep();
            n = GetCurrentRate();
        }

    }

    /// <summary>
    /// Handles r freshly received bytes: they go to an attached stream if there is one; otherwise
    /// they are added to the ring buffer at writePos and reported to the owner.
    /// </summary>
    protected void CommitWrite(int r) {
        try {
            // r <= 0 means the peer sent nothing, so a non-idle connection moves to wstClosing;
            // Process then drains and closes it.
            if (r > 0) {
                if (activeStream != null) {
                    if (hasRawCopy) {
                        activeStream.WriteStream(buffer, readPos, r);
                        hasRawCopy = false;
                    }
                    else {
                        activeStream.WriteStream(overflowBuffer, 0, r);
                    }

                    // Bytes taken by the stream are not also stored in the ring buffer.
                    r = 0;
                }

                // After a detach or end of stream, bytes that landed in overflowBuffer are moved
                // into the ring buffer and the stream state is cleared.
                if (needsFlush) {
                    if (overflowBuffer != null)
                        Array.Copy(overflowBuffer, 0, buffer, writePos, r);
                    else
                        r = 0;

                    needsFlush = false;
                    activeStream = null;
                    overflowBuffer = null;
                }

                if (activeStream == null)
                    owner.OnSocketData(1, buffer, writePos, r);

                writePos = WrapIndex(writePos, r);

                hasNewData = true;
            }
            else if (connState != wstIdle)
                connState = wstClosing;

            Process();
        }
        catch {}
    }

    /// <summary>
    /// Delivers buffered data until nothing more can be delivered. Only one dispatch runs at a
    /// time, and only on the owner's thread eventThread (or on any thread if eventThread is null). Any other caller
    /// just wakes the waiters on base.v and returns.
    /// </summary>
    private void ProcessBuffer(bool onClose) {
        // Does nothing while idle.
        if (onClose && connState == wstIdle)
            return;

        // A nested call, or a call from a thread other than owner.eventThread when one is set,
        // only wakes waiters; the running pass picks up the new data.
        if (isDispatching || !((owner.eventThread ==  null) || (Thread.CurrentThread == owner.eventThread))) {
            RuntimeHelper.PulseAll(base.SyncObject);
            return;
        }

        isDispatching = true;

        try {

            object current = socket;

            do {
                if (lastLineTerminator != -1)
                {
                    if (!HasData())
                        break;

                    // Drops the LF of a CR LF pair; if nothing is buffered yet, the loop stops and
                    // the check waits for the next pass.
                    if (lastLineTerminator == 13 && buffer[scanPos] == 10)
                        readPos = scanPos = SeekPosition(scanPos, 1, 0);

                    lastLineTerminator = -1;
                }

                // With flushOnChange off, data stays buffered until SetFlushOnChange(true).
                if (!flushOnChange)
                    break;

                if (HasData())
                {
                    byte[] vptr;

                    // Order matters: line mode wins over the pattern, and the pattern over plain
                    // chunks.
                    if (IsHalted())
                    {
                        vptr = ReadLine();
                        if (vptr != null)
                        {
                            // Consumption is committed before SendChunk runs, so a handler sees
                            // the buffer without this chunk.
                            readPos = scanPos;
                            owner.OnDataDelivered(vptr.Length);
                            SendChunk(vptr, true);
                            continue;
                        }
                    }

                    if (pattern.Length != 0)
                    {
                        bool local = false;
                        vptr = ReadUntilPattern(pattern, ref local);
                        if (vptr != null)
                        {
                            readPos = scanPos;
                            owner.OnDataDelivered(vptr.Length);
                            SendChunk(vptr, local);
                            continue;
                        }
                    }

                    vptr = ReadAvailable();
                    if (vptr != null) {
                        readPos = scanPos;
                        owner.OnDataDelivered(vptr.Length);
                        SendChunk(vptr, false);
                        continue;
                    }
                }
                // Once closing, bytes that fit no rule are discarded so the close can proceed.
                if (onClose && connState == wstClosing)
                    readPos = scanPos = writePos;
                break;
            } while (current == socket);
        } finally {
            isDispatching = false;
            // Runs a deferred disconnect once a blocked channel has drained.
            if (isBlocked && resumePending && !HasData())
            {
                resumePending = false;
                Disconnect(false, false);
            }
        }

        if (onClose && connState == wstClosing && !HasData()) {
            ResetState();
            OnClosed(pendingError);

            pendingError = null;
        }

        // While still connected, control passes to the subclass Dispatch.
        if (onClose && connState == wstConnected) {
            Dispatch();
        }

    }

    private long GetCurrentRate() {
        long n;
        lock (base.SyncObject) {
            n = TimeHelper.UnixTimeMillis();

            // The 60-second window resets even when no rate limit is set.
            if (n - windowStart > 60 * 1000)
            {
                windowStart = measureStart = n;
                byteCount = 0;
            }

            if (rateLimit <= 0)
                return -1;
            else if (n - measureStart <= 0)
                return 0;

            if (byteCount <  0)
                byteCount = 0;

            // Bytes per second since measureStart; 30000 bytes over 1500 ms gives 20000.
            return (long) (byteCount / ((n - measureStart) / 1000.0));
        }
    }

    protected virtual bool TryProcess() {
        throw new System.NotSupportedException();
    }

    /// <summary>
    /// Flush, ResumeTransfer, Dispatch and SendRaw are reached from Disconnect, ResetState,
    /// ProcessBuffer and DispatchWrite, and the base versions throw NotSupportedException.
    /// </summary>
    protected virtual void Flush() {
        throw new System.NotSupportedException();
    }

    protected virtual void ResumeTransfer() {
        throw new System.NotSupportedException();
    }

    public virtual void Dispatch() {
        throw new System.NotSupportedException();
    }

    public virtual void SendRaw(byte[] b, int o, int l, int f, bool blocking) {
        throw new System.NotSupportedException();
    }

    /// <summary>
    /// The event hooks below do nothing by default.
    /// </summary>
    public virtual void OnFailure(CodedException ex) {
    }

    public virtual void OnClosed(CodedException ex) {
    }

    public virtual void SendChunk(byte[] b, bool d) {
    }

    public virtual void OnFault(CodedException soe) {
    }

    public virtual void OnDisconnected() {
    }

    public virtual void HandleData(int t, byte[] b) {
    }

    public int ReadBytes(byte[] b, int o, int l) {
        // returns current consumed length
        int f = Math.Min(l, GetFreeSpace());
        Array.Copy(b, o, buffer, writePos, f);
        owner.OnSocketData(1, b, o, f);
        writePos = WrapIndex(writePos, f);
        Process();
        return f;
    }

    public void ReadBlock(byte[] b, int o, int l, int f, int typ) {
        // Records typ so a later SetBuffer passes it to HandleData.
        SendRaw(b, o, l, f, true);
        extraValue = typ;
    }

    public void SetBuffer(byte[] b) {
        HandleData(extraValue, b);
    }

    public void SetException(CodedException ex) {
    }

    public void Close() {
    }

    public void SetEof(bool e) {
        lock (base.SyncObject) {
            // End of stream detaches the stream and marks the next CommitWrite to move overflow
            // bytes into the ring buffer.
            needsFlush = true;
            hasRawCopy = false;
            activeStream = null;
            RuntimeHelper.PulseAll(base.SyncObject);
        }

        // On a secure channel, end of stream also starts closing.
        if (e && isSecure) {
            connState = wstClosing;
        }
    }

    public void Reset() {
        owner.WaitStep();
    }

    public IStreamSink GetActiveStream() {
        return activeStream;
    }

    public void SetSecure(bool enabled) {
        isSecure = enabled;
    }

    public bool IsSecure() {
        return isSecure;
    }

    public void SetKeepAlive(bool enabled) {
        keepAlive = enabled;
    }

    public bool IsKeepAlive() {
        return keepAlive;
    }

    public void AttachStream(IStreamSink dest) {
        socket.Blocking = true;
        // While a stream is attached, the socket blocks and received bytes use a 20480-byte
        // overflow buffer unless hasRawCopy points CommitWrite at the ring buffer.
        overflowBuffer = new byte[20480];
        hasRawCopy = !hasNewData;
        needsFlush = false;
        activeStream = dest;
        activeStream.SetReader(this);

        // Bytes that arrived before the attach are pushed out at once; isDispatching is cleared
        // first.
        if (hasNewData) {
            isDispatching = false;
            Dispatch();
        }
    }

    public void DetachStream() {
        lock (base.SyncObject) {
            if (activeStream != null) {
                // With keepAlive, the stream is only flushed and kept, and the loop below waits
                // until SetEof or CommitWrite detaches it.
                if (keepAlive) {
                    activeStream.Flush();
                }
                else {
                    activeStream = null;
                    needsFlush = true;
                    hasRawCopy = false;
                }
            }

            while (activeStream != null)
                owner.WaitStep();
        }

        // Restores the configured blocking mode that AttachStream overrode.
        if (socket != null)
            socket.Blocking = blockingMode;
    }

    public bool IsDataReady() {
        return hasNewData;
    }

    public void SetDataReady(bool value) {
        hasNewData = value;
    }
}

}
