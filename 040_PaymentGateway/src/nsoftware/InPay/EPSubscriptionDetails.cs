using System;
using System.ComponentModel;
using PaymentGateway;

namespace nsoftware.InPay {
  /// <summary>
///   Describes a subscription.
/// </summary>
///
/// <remarks>
/// <para>The various properties (<c>CardNumber</c>, <c>RecurAmount</c>, etc.) contain the information that describes the subscription. </para>
/// </remarks>

[TypeConverter(typeof(ExpandableObjectConverter))]
public class EPSubscriptionDetails : ICloneable, IDisposable, IDescriptiveProps {
  /// <summary>
  /// Each property is a read-only view of one getter on this inner object. The list keeps bare
  /// OrderContext items and rewraps them on access, so two wrappers can share one inner object.
  /// </summary>
  private OrderContext unwrappedObject = null;

  public EPSubscriptionDetails() {
    unwrappedObject=new OrderContext();
  }

  /// <summary>
  /// Wraps an existing inner object without copying it; changes made through either side are
  /// visible in both. The list and Clone use this path.
  /// </summary>
  internal EPSubscriptionDetails(OrderContext wrappingObject) {
    unwrappedObject=wrappingObject;
  }

  internal OrderContext Unwrap() {
    return unwrappedObject;
  }

  /// <summary>
  ///   The subscription card's expiration month.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's card expiration month.
  /// </remarks>

  [DefaultValue(0)]
  public int CardExpMonth {
    get {
      try {
        // The getter names on the inner object do not match the property names; each property's
        // mapping is fixed, so swapping a getter changes which value it returns.
        return unwrappedObject.GetMode();
      } catch (CodedException ex) {
        // Gateway failures are raised to callers only as InPayException, so they never see
        // CodedException. The same wrapping is used by every property below.
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription card's expiration year.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's card expiration year.
  /// </remarks>

  [DefaultValue(0)]
  public int CardExpYear {
    get {
      try {
        return unwrappedObject.GetStatus();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription card number.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the card number for the subscription.
  /// </remarks>

  [DefaultValue("")]
  public string CardNumber {
    get {
      try {
        return unwrappedObject.GetCurrency();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's end date.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's end date.
  /// </remarks>

  [DefaultValue("")]
  public string EndDate {
    get {
      try {
        return unwrappedObject.GetLanguage();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's recurring payment frequency.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's recurring payment frequency.
  /// </remarks>

  [DefaultValue("")]
  public string Frequency {
    get {
      try {
        return unwrappedObject.GetRegion();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's recurring payment frequency unit.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's recurring payment frequency unit.
  /// </remarks>

  [DefaultValue("")]
  public string FrequencyUnit {
    get {
      try {
        return unwrappedObject.GetLocale();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's last recurring payment date.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the date of the most recent recurring payment.
  /// </remarks>

  [DefaultValue("")]
  public string LastPaymentDate {
    get {
      try {
        return unwrappedObject.GetHost();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's next scheduled recurring payment date.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the date of the next scheduled recurring payment.
  /// </remarks>

  [DefaultValue("")]
  public string NextPaymentDate {
    get {
      try {
        return unwrappedObject.GetPath();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's recurring payment amount.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the recurring payment amount.
  /// </remarks>

  [DefaultValue("")]
  public string RecurAmount {
    get {
      try {
        return unwrappedObject.GetToken();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's remaining number of payments.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the remaining number of payments.
  /// </remarks>

  [DefaultValue(0)]
  public int RemainingPayments {
    get {
      try {
        return unwrappedObject.GetIndex();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's start date.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's start date.
  /// </remarks>

  [DefaultValue("")]
  public string StartDate {
    get {
      try {
        return unwrappedObject.GetSession();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's current status.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the subscription's current status.
  /// </remarks>

  [DefaultValue("")]
  public string Status {
    get {
      try {
        return unwrappedObject.GetHeader();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The unique subscription identifier assigned by Payments.
  /// </summary>
  ///
  /// <remarks>
  ///   This fields contains the unique identifier assigned to this subscription.
  /// </remarks>

  [DefaultValue("")]
  public string SubscriptionId {
    get {
      try {
        return unwrappedObject.GetFooter();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription name.
  /// </summary>
  ///
  /// <remarks>
  ///   This fields contains the friendly name of the subscription.
  /// </remarks>

  [DefaultValue("")]
  public string SubscriptionName {
    get {
      try {
        return unwrappedObject.GetBody();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }

  /// <summary>
  ///   The subscription's scheduled number of payments.
  /// </summary>
  ///
  /// <remarks>
  ///   This property contains the originally scheduled number of payments.
  /// </remarks>

  [DefaultValue(0)]
  public int TotalPayments {
    get {
      try {
        return unwrappedObject.GetMask();
      } catch (CodedException ex) {
        throw new InPayException(ex);
      }
    }
  }
  /// <summary>
  ///   Releases the EPSubscriptionDetails object.
  /// </summary>
  ///
  /// <remarks>
  ///   Disposes the underlying object, if disposable, and releases the reference to it.
  /// </remarks>

  public void Dispose() {
    // OrderContext is cast through object because the compiler may not know statically whether it
    // implements IDisposable; the runtime check decides.
    if (unwrappedObject != null && (object) unwrappedObject is System.IDisposable)
      ((System.IDisposable) (object) unwrappedObject).Dispose();
    // Cleared even when the inner object is not disposable, so every later property read or Clone
    // fails fast instead of reaching a released object. Calling Dispose twice does nothing more.
    unwrappedObject = null;
  }

  /// <summary>
  ///   Returns a copy of the EPSubscriptionDetails object.
  /// </summary>
  ///
  /// <remarks>
  ///   Returns a copy of the EPSubscriptionDetails object.
  /// </remarks>

  public object Clone() {
    // The inner OrderContext is cloned before it is rewrapped, so the copy shares no state with
    // this object. Calling Clone after Dispose throws because the inner reference is then null.
    return new EPSubscriptionDetails((OrderContext)unwrappedObject.Clone());
  }

  /// \cond nodocs
  [EditorBrowsable(EditorBrowsableState.Never)]
  public string[] GetDescriptiveProps() {
    // With no descriptive props on the inner object, the answer is an empty array, never null.
    if ((object) unwrappedObject is IDescriptiveProps)
      return ((IDescriptiveProps) (object) unwrappedObject).GetDescriptiveProps();
    else
      return new String[0];
  }
  /// \endcond

  /// \cond nodocs
  [EditorBrowsable(EditorBrowsableState.Never)]
  public bool GetShouldSerialize() {
    // Without descriptive props on the inner object, it reports that nothing should be serialized.
    if ((object) unwrappedObject is IDescriptiveProps)
      return ((IDescriptiveProps) (object) unwrappedObject).GetShouldSerialize();
    else
      return false;
  }
  /// \endcond
}

/// <summary>
/// Wraps an IList that holds bare OrderContext items (or nulls). Items are wrapped in
/// EPSubscriptionDetails when read and unwrapped when written, so every read returns a new wrapper
/// over the same stored object.
/// </summary>
public sealed class EPSubscriptionDetailsList : ICloneable, System.Collections.Generic.IList<EPSubscriptionDetails>, System.Collections.IList {
  private System.Collections.IList m_List = null;

  /// <summary>
  /// Only this list's mutating members check this flag, and each throws NotSupportedException when
  /// it is set. The inner list can still be changed by whoever holds it.
  /// </summary>
  private bool readOnly = false;

  internal EPSubscriptionDetailsList(System.Collections.IList list, bool readOnly) {
    m_List = list;
    this.readOnly = readOnly;
  }

  public void Add(EPSubscriptionDetails value) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Add(UnwrapHelper(value));
  }

  /// <summary>
  /// Contains and IndexOf have no read-only check because they do not change the list.
  /// </summary>
  public bool Contains(EPSubscriptionDetails value) {
    return m_List.Contains(UnwrapHelper(value));
  }

  public int IndexOf(EPSubscriptionDetails value) {
    return m_List.IndexOf(UnwrapHelper(value));
  }

  public void Insert(int index, EPSubscriptionDetails value) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Insert(index, UnwrapHelper(value));
  }

  public bool Remove(EPSubscriptionDetails value) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    // Contains runs before Remove because the non-generic IList.Remove returns nothing; its result
    // is what reports whether an item was removed, and removing an absent item is a silent no-op.
    bool contains = m_List.Contains(UnwrapHelper(value));
    // Unwrapping twice yields the same inner OrderContext, so Contains and Remove look for the
    // same object; matching uses the inner object's equality, not the wrapper's.
    m_List.Remove(UnwrapHelper(value));
    return contains;
  }

  /// <summary>
  /// Wraps items through the generic enumerator, then WrapHelper passes existing wrappers through
  /// unchanged. Copying stops silently when the array is full rather than throwing, so a short
  /// array gets a partial copy.
  /// </summary>
  public void CopyTo(EPSubscriptionDetails[] array, int index) {
    System.Collections.IEnumerator enu = GetEnumerator();
    // For an array of length 3 and index 1, at most two items are copied, into slots 1 and 2,
    // whatever Count is.
    while (enu.MoveNext() && index < array.Length)
      array.SetValue(WrapHelper(enu.Current), index++);
  }

  public System.Collections.Generic.IEnumerator<EPSubscriptionDetails> GetEnumerator() {
    return new EPSubscriptionDetailsEnumerator(m_List.GetEnumerator(), new WrapDelegate(EPSubscriptionDetailsList.Wrap));
  }

  public int Add(object value) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    return m_List.Add(UnwrapHelper(value));
  }

  public bool Contains(object value) {
    return m_List.Contains(UnwrapHelper(value));
  }

  public int IndexOf(object value) {
    return m_List.IndexOf(UnwrapHelper(value));
  }

  public void Insert(int index, object value) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Insert(index, UnwrapHelper(value));
  }

  object System.Collections.IList.this[int index] {
    get {
      return WrapHelper(m_List[index]);
    }
    set {
      if (readOnly)
        throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      m_List[index] = UnwrapHelper(value);
    }
  }

  public void Remove(object value) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Remove(UnwrapHelper(value));
  }

  public void CopyTo(System.Array array, int index) {
    System.Collections.IEnumerator enu = m_List.GetEnumerator();
    // Like the typed overload, this one stops at the end of the array instead of throwing for lack
    // of room.
    while (enu.MoveNext() && index < array.Length)
      array.SetValue(WrapHelper(enu.Current), index++);
  }

  /// <summary>
  /// Items that are already wrappers pass through, so a list may hold either form without being
  /// wrapped twice. Anything else must be an OrderContext, or the cast throws InvalidCastException.
  /// </summary>
  private static object Wrap(object o) {
    if (o is EPSubscriptionDetails)
      return o;
    else
      return new EPSubscriptionDetails((OrderContext)o);
  }

  /// <summary>
  /// Accepts a bare OrderContext or a wrapper. Any other type throws InvalidCastException, which is
  /// how values of the wrong type are rejected in the untyped IList members.
  /// </summary>
  private static object Unwrap(object o) {
    if (o is OrderContext)
      return o;
    else
      return ((EPSubscriptionDetails) o).Unwrap();
  }

  /// <summary>
  /// A null item stays null instead of becoming a wrapper around null.
  /// </summary>
  private object WrapHelper(object o) {
    return o == null ? null : Wrap(o);
  }

  /// <summary>
  /// Null is stored as null, so the list can hold null entries and Contains(null) looks for one.
  /// </summary>
  private object UnwrapHelper(object o) {
    return o == null ? null : Unwrap(o);
  }

  public int Count {
    get { return m_List.Count; }
  }

  public bool IsSynchronized {
    get { return m_List.IsSynchronized; }
  }

  public object SyncRoot {
    get { return m_List.SyncRoot; }
  }

  /// <summary>
  /// Each source item is cloned, so the two lists share no inner objects afterward. It goes through
  /// Add, so a read-only target throws at the first item; items already added stay added.
  /// </summary>
  public void AddRange(EPSubscriptionDetailsList coll) {
    foreach (EPSubscriptionDetails r in coll)
      Add((EPSubscriptionDetails) r.Clone());
  }

  public void Clear() {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Clear();
  }

  public bool IsFixedSize {
    get { return m_List.IsFixedSize; }
  }

  public bool IsReadOnly {
    get { return readOnly; }
  }

  public void RemoveAt(int index) {
    if (readOnly)
      throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.RemoveAt(index);
  }

  public EPSubscriptionDetails this[int index] {
    get {
      // Each read builds a new wrapper, so two reads of one index are different objects with equal
      // data; compare them by content, not by reference.
      return (EPSubscriptionDetails)WrapHelper(m_List[index]);
    }
    set {
      if (readOnly)
        throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      m_List[index] = UnwrapHelper(value);
    }
  }

  System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
    // The untyped enumerator uses WrappingEnumerator while the generic one uses
    // EPSubscriptionDetailsEnumerator; both wrap through the same Wrap delegate.
    return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(EPSubscriptionDetailsList.Wrap));
  }

  /// <summary>
  /// A deep copy: each item's inner object is cloned into a new ObjectList, and the copy keeps the
  /// read-only flag. A null entry makes this throw, since this[i] returns null for it.
  /// </summary>
  public object Clone() {
    ObjectList c = new ObjectList();
    for (int i = 0; i < Count; i++) {
      c.Add(UnwrapHelper(this[i].Clone()));
    }
    return new EPSubscriptionDetailsList(c, readOnly);
  }

}

/// <summary>
/// Passes movement straight to the inner enumerator and wraps only in Current; the value of a null
/// element stays null.
/// </summary>
public class EPSubscriptionDetailsEnumerator : System.Collections.Generic.IEnumerator<EPSubscriptionDetails>, System.Collections.IEnumerator {

  private WrapDelegate Wrap;

  private System.Collections.IEnumerator m_Enumerator = null;

  internal EPSubscriptionDetailsEnumerator(System.Collections.IEnumerator enumerator, WrapDelegate wrap) {
    m_Enumerator = enumerator;
    Wrap = wrap;
  }

  /// <summary>
  /// Wrap is the list's static Wrap, so elements that are already wrappers are returned as they
  /// are.
  /// </summary>
  protected object WrapHelper(object o) {
    return o == null ? null : Wrap(o);
  }

  public EPSubscriptionDetails Current {
    get {
      return (EPSubscriptionDetails)WrapHelper(m_Enumerator.Current);
    }
  }

  object System.Collections.IEnumerator.Current {
    get {
      return WrapHelper(m_Enumerator.Current);
    }
  }

  public bool MoveNext() {
    return m_Enumerator.MoveNext();
  }

  /// <summary>
  /// Reset is forwarded as is; inner enumerators that do not support it throw here.
  /// </summary>
  public void Reset() {
    m_Enumerator.Reset();
  }

  /// <summary>
  /// Drops the inner enumerator without disposing it. Any later MoveNext, Reset or Current throws
  /// NullReferenceException.
  /// </summary>
  public void Dispose() {
    m_Enumerator = null;
  }

}
}

namespace PaymentGateway {

internal interface ITransferEvents {
  void OnData(byte[] data);
  void OnHeader(string text);
  void OnRequest(string name, string value, string text, bool flag);
  void OnRedirect(string location);
  void FireError(int code, string description);
  void OnCookies(string name, string[] values);
  void OnStart(string text);
  void OnEnd(string text);
  void OnStatus(string text);
  void OnPair(string name, string value);
  void OnResponse(string name, string value, string text, bool flag);
  void OnError(string name, string text);
}

internal interface ILengthProvider {
  long GetLength();
}

internal interface IResponseHandler {
  void SetCode(int code, string text);
  void SetPart(string name, int index, string value);
  void SetReason(int code, string text);
  void SetLimit(int limit);
  void SetField(int index, string value);
  void SetValue(string name, string value);
  void SetFlags(string name, bool[] flags);
  void SetEntry(string first, string second, string third, string fourth, string fifth, bool flag);
  void SetIndexed(string name, int index, string value);
  void SetCount(int count);
  void SetBlock(int index, long position, int length, byte[] data);
}

internal interface IChunkWriter {
  void WriteChunk(byte[] buffer, int offset, int length);
}

internal interface IMessageHandler {
  void HandleBytes(byte[] data);
  void HandleText(string text);
  void HandleCode(int code, string text);
  void HandleName(string name);
  void HandleTag(string tag);
}

internal interface ISecureTransform : System.Security.Cryptography.ICryptoTransform, System.IDisposable {
  byte[] GetOutput();
  void SetInput(byte[] input);
}

internal interface IStatusEvents {
  void OnStatusCode(int code, string text);
  void OnStatusPart(string name, int index, string value);
  void OnStatusReason(int code, string text);
  void OnStatusPair(string name, string value);
  void OnStatusFlags(string name, bool[] flags);
  void OnStatusEntry(string first, string second, string third, string fourth, string fifth, bool flag);
  void OnStatusIndexed(string name, int index, string value);
  void OnStatusCount(int count);
  void OnStatusBlock(int index, long position, int length, byte[] data);
  void OnStatusLimit(int limit);
  void OnStatusField(int index, string value);
}

internal interface IConnectionState {
  void SetConnected(bool connected);
  void WriteBuffer(byte[] buffer, int offset, int length);
  void SetTimeout(int timeout);
  void Connect();
  void Disconnect();
  void SetHost(string host);
  bool IsReady(string name);
  void Reset();
  bool IsOpen();
}

internal interface IRecordWriter {
  void WriteCode(int code);
  void WriteLine(int code, string text);
  void WriteRecord(int code, string text, byte[] data);
}

internal interface IBytesProvider {
  byte[] GetBytes();
}

internal interface IErrorSink {
  void FireError(int code, string description);
}

internal interface IClientErrorEvents : IStatusEvents2 {
  void FireError(int code, string description);
}

internal interface IServerErrorEvents : IStatusEvents2 {
  void FireError(int code, string description);
}

internal interface IProxyErrorEvents : IStatusEvents2 {
  void FireError(int code, string description);
}

internal interface IAuthErrorEvents : IStatusEvents2 {
  void FireError(int code, string description);
}

internal interface IFaultSink {
  void FireError(int code, string description);
}

internal interface IErrorListener {
  void FireError(int code, string description);
}

internal interface IFaultListener {
  void FireError(int code, string description);
}

internal interface ISslEvents : IStatusEvents2 {
  void FireError(int code, string description);
  void FireStatus(string message);
}

internal interface IDataEvents {
  void OnDataCode(string name, int code, string text);
  void OnDataRecord(string name, string value, bool flag, long size, string text);
  void OnDataText(int code, string text);
  void OnDataCount(int count);
  void OnDataBlock(int index, long position, int length, byte[] data);
  void OnDataLimit(int limit);
  void OnDataField(int index, string value);
}

internal interface IBufferWriter {
  void WriteBuffer(byte[] buffer, int offset, int length);
}

/// <summary>
/// Turns a stored item into its public wrapper type; the list and its enumerators share one.
/// </summary>
internal delegate object WrapDelegate(object o);

/// <summary>
/// The wrapper passes these calls to its inner object when that object implements this interface.
/// </summary>
internal interface IDescriptiveProps {
  string[] GetDescriptiveProps();
  bool GetShouldSerialize();
}

internal interface IStreamSource {
  void WriteBytes(byte[] buffer, int offset, int length);
  byte[] ReadBytes();
  long GetPosition();
}

internal interface IPacketEvents {
  void OnPacketCode(int code, string text);
  void OnPacketPart(string name, int index, string value);
  void OnPacketData(byte[] data, bool last);
  void OnPacketText(int code, string text);
  void OnPacketField(int index, string value);
  void OnPacketEnd();
}

internal interface IFaultEvents {
  void OnFault(int code, string text);
  void OnFaultCode(int code);
}

internal interface IPropertyBag {
  object GetSocket();
  void ReplaceSocket(object socket);
  string GetLocalHost();
  void SetLocalHost(string host);
  int GetLocalPort();
  void SetLocalPort(int port);
  string GetRemoteHost();
  void SetRemoteHost(string host);
  int GetRemotePort();
  void SetRemotePort(int port);
  bool IsReady();
  bool IsEnabled();
  void SetEnabled(bool value);
  bool GetBlocking();
  void SetBlocking(bool value);
  long GetRateLimit();
  void SetRateLimit(long value);
  bool CanReceive();
  void SetCanReceive(bool value);
  bool IsFlagged();
  void SetFlagged(bool value);
  bool GetIPv6Enabled();
  void SetIPv6Enabled(bool value);
  bool IsHalted();
  void SetHalted(bool value);
  int GetMaxChunkSize();
  void SetMaxChunkSize(int value);
  bool IsQuiet();
  void SetQuiet(bool value);
  bool GetLingerEnabled();
  void SetLingerEnabled(bool value);
  int GetLingerTime();
  void SetLingerTime(int value);
  bool GetOutOfBandInline();
  void SetOutOfBandInline(bool value);
  bool GetDebugEnabled();
  void SetDebugEnabled(bool value);
  bool GetKeepAliveEnabled();
  void SetKeepAliveEnabled(bool value);
  int GetKeepAliveTime();
  void SetKeepAliveTime(int value);
  int GetKeepAliveInterval();
  void SetKeepAliveInterval(int value);
  int GetReceiveBufferSize();
  void ApplyReceiveBufferSize(int value);
  int GetSendBufferSize();
  void ApplySendBufferSize(int value);
  byte[] GetPattern();
  void SetPattern(byte[] value);
  int GetLimitBytes();
  void SetLimitBytes(int value);
  bool IsBlocked();
  void SetBlocked(bool value);
  bool IsKeepAlive();
  void SetKeepAlive(bool value);
  bool IsSecure();
  void SetSecure(bool value);
  bool IsDataReady();
  void SetDataReady(bool value);
  void Process();
  void SetFlushOnChange(bool value);
  void Disconnect(bool graceful, bool notify);
  void SendUrgentData(byte[] data);
  void SendBytes(byte[] buffer, int offset, int length);
  void SendSegment(byte[] buffer, int offset, int length, int flags);
  int GetExtraValue();
  void Send(byte[] data);
  void DetachStream();
  void AttachStream(IStreamSink stream);
  IStreamSink GetActiveStream();
  void Dispatch();
  void OnFailure(CodedException error);
  void OnClosed(CodedException error);
  void SendChunk(byte[] data, bool last);
  void OnFault(CodedException error);
  void OnDisconnected();
  void HandleData(int code, byte[] data);
}

internal interface IProgressEvents {
  void OnProgress(int code, string text);
  void OnProgressAmount(long amount, int percent);
}

/// <summary>
/// Filled and read elsewhere; it stays null until something assigns it.
/// </summary>
internal sealed class NameIndexTable {
  // Holds mapping from String -> Integer.
  internal static System.Collections.Generic.Dictionary<string, int> nameIndex;
}

internal interface IBlockFactory {
  INodeSet CreateBlockSet();
}

internal interface IBlockSource : IPrivateKeyData, IBytesProvider, INodeProvider {
  Asn1Integer SecondValue();
}

internal interface IBlockReader : IBlockFactory, IPrivateKeyData, IBytesProvider {
  Asn1Integer PrivateValue();
}

internal interface INodeSet {
  Asn1Integer GetNodeA();
  Asn1Integer GetNodeB();
  Asn1Integer GetNodeC();
  Asn1Integer GetP();
  Asn1Integer GetQ();
  Asn1Integer GetG();
}

internal interface IBlockWriter : IBlockFactory, DsaKeyParameters, IBytesProvider {
  Asn1Integer PublicValue();
}

internal interface IBlockCursor : DsaKeyParameters, IBytesProvider, INodeProvider {
  Asn1Integer PublicExponent();
}

internal interface IBlockStore : IBlockSource, IPrivateKeyData, IBytesProvider, INodeProvider {
  Asn1Integer GetNodeD();
  Asn1Integer GetNodeE();
  Asn1Integer GetNodeF();
  Asn1Integer GetNodeG();
  Asn1Integer GetNodeH();
  Asn1Integer GetNodeI();
}

internal interface INodeProvider {
  Asn1Integer GetNode();
}

internal interface IStreamSink {
  bool IsWritable();
  int ReadStream(byte[] buffer, int offset, int length);
  void WriteStream(byte[] buffer, int offset, int length);
  void WriteStreamAt(byte[] buffer, int offset, int length, int position);
  object GetSource();
  object GetTarget();
  void SetReader(IStreamReader reader);
  void SetName(string name);
  void SetPath(string path);
  void SetFlagA(bool value);
  void SetOptions(Certificate2 certificate);
  void SetState(object state);
  void SetLimit(int limit);
  void SetHandler(ConnectionOptions options);
  void SetFlagB(bool value);
  void SetFlagC(bool value);
  void SetEvents(IStatusEvents2 events);
  void Flush();
  void SetFlagD(bool value);
}

internal struct NativeBlobInfo {
  public int Version;
  public unsafe sbyte* Data;
  public unsafe char* Label;
  public int DataLength;
  public int Usage;
  public nsoftware.Sys.Internal.Public.CRYPT_BLOB Blob;
}

internal struct NativeCertList {
  public uint ElementCount;
  public uint Flags;
  public unsafe nsoftware.Sys.Internal.Public.CERT_CONTEXT** Certificates;
  public unsafe void* Handle;
  public uint Capacity;
  public unsafe void** Pointers;
  public uint Count;
  public unsafe uint* Counts;
  public int ErrorCode;
  public int Status;
  public int Reason;
  public uint Options;
  public uint Extra;
  public uint Timeout;
}

/// <summary>
/// Size pins the marshalled struct at 512 bytes whatever its fields add up to; native code relies
/// on that fixed size.
/// </summary>
[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 512)]
internal struct NativeStringBuffer {
  public unsafe char* Text;
  public unsafe char* Name;
  public uint Length;
  public uint MaxLength;
  public uint Offset;
  public unsafe void* Pointer;
  public uint Reserved;
}

internal struct NativeAlgorithmInfo {
  internal int Kind;
  internal int Size;
  internal nint Handle;
  internal nsoftware.Sys.Internal.Public.CRYPT_ALGORITHM_IDENTIFIER Identifier;
  internal unsafe void* Data;
  internal int Flags;
  internal int Status;
}

internal struct NativeChainInfo {
  public int Version;
  public unsafe nsoftware.Sys.Internal.Public.CERT_CONTEXT* Certificate;
  public nsoftware.Sys.Internal.Public.CERT_TRUST_STATUS TrustStatus;
  public nint Handle;
  public unsafe NativeByteArray* Elements;
  public unsafe NativeByteArray* Policies;
  public unsafe char* Name;
}

internal struct NativeKeyUsage {
  public uint Usage;
  public NativeByteArray Extension;
}

internal struct NativeHandleHolder {
  public nint Handle;
}

internal struct NativeExtensionInfo {
  public int Count;
  public NativeKeyUsage Usage;
}

internal struct NativeSearchInfo {
  public int Flags;
  public int Count;
  public unsafe void* Handle;
}

internal struct NativePolicyInfo {
  public int Identifier;
  public uint Flags;
  public uint Qualifiers;
  public unsafe char* Text;
}

internal struct NativeTrustInfo {
  public int Version;
  public nsoftware.Sys.Internal.Public.CERT_TRUST_STATUS TrustStatus;
  public int Count;
  public unsafe NativeChainInfo** Elements;
  public unsafe void* Handle;
}

internal struct NativeByteArray {
  public uint Length;
  public unsafe sbyte** Items;
}

internal struct NativeRange {
  internal int Start;
  internal int End;
}

internal struct NativeOidInfo {
  internal int Version;
  internal int Count;
  internal int Flags;
  internal unsafe void** Handles;
}

internal struct NativeNameInfo {
  public unsafe char* Name;
  public int NameLength;
  public unsafe char* Value;
  public int ValueLength;
  public unsafe char* Display;
  public int DisplayLength;
  public int Type;
}

internal struct NativeCertInfo {
  public int Version;
  public nsoftware.Sys.Internal.Public.CERT_TRUST_STATUS TrustStatus;
  public int Count;
  public unsafe NativeTrustInfo** Entries;
}

internal interface IOutputEvents {
  void OnOutputBlock(byte[] data, string first, string second, string third, int code, int length);
  void OnOutputFlag(byte[] data, string first, string second, string third, bool flag);
  void OnOutputIndexed(string name, int index, string value, int code);
  void OnOutputCode(int code, string text);
  void OnOutputText(string text);
}

internal interface IOptionsStore {
  void SetName(string name);
  string GetName();
  void SetLimit(int limit);
  int GetLimit();
  void SetCount(int count);
  int GetCount();
  void SetIndex(int index);
  int GetIndex();
  void SetEnabled(bool enabled);
  bool IsNamed();
  bool HasLimit();
  bool HasCount();
  void SetOptions(Certificate2 certificate);
  Certificate2 GetOptions();
}

internal interface IStatusEvents2 {
  void FireSSLStatus(string message);
  void FireSSLServerAuthentication(byte[] certEncoded, string certSubject, string certIssuer, string status, bool[] accept);
}

internal interface IStreamReader {
  int ReadBytes(byte[] buffer, int offset, int length);
  void ReadBlock(byte[] buffer, int offset, int length, int position, int flags);
  void SetBuffer(byte[] buffer);
  void SetException(CodedException error);
  void Close();
  void SetEof(bool eof);
  void Reset();
}

internal interface IClientSession {
  void Send(string name, int code, int flags, Certificate2 certificate, CertificateInfo info, ObjectList items, string text, int mode, string value);
  void SetHandler(CertificateStoreSettings settings);
  void SetHost(string host);
  CertificateInfo OpenBytes(string name, byte[] data);
  CertificateInfo OpenText(string name, string text);
  void SetCredentials(string user, string password);
  Certificate2[] ListItems(string name);
  nint GetHandle();
  int GetStatus();
  string FindValue(string name, string value);
  bool HasValue(string name);
  string GetValue(string name);
  IPrivateKeyData GetNamedItem(string name, string value);
  string GetBytesText(string name, byte[] data);
  DsaKeyParameters GetReader(string name, byte[] data);
  void Store(string name, string value, string text, int mode);
  void StoreBytes(byte[] data, string name, string value, int mode);
  void SendAsync(string name, int code, int flags, Certificate2 certificate, CertificateInfo info, ObjectList items, string text, int mode, string value);
  void Write(int code, byte[] data, string text);
  void Commit();
  void SetContext(nint context);
  string Encode(byte[] data, long position, int length, string text);
}

/// <summary>
/// The LPWStr fields are marshalled as pointers to wide-character strings, so this struct's layout
/// holds pointers, not inline text.
/// </summary>
internal struct NativeCryptProviderInfo {
  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]
  public string ContainerName;
  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]
  public string ProviderName;
  public uint ProviderType;
  public System.Guid ProviderGuid;
  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]
  public string ContainerPath;
  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]
  public string UniqueName;
  public uint Flags;
  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]
  public string Pin;
  [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)]
  public string Description;
}

internal struct NativeSessionHandles {
  public nint Handle;
  public nint Context;
}

}

namespace nsoftware.InPay {

/// <summary>
///   The recurring account's ownership class.
/// </summary>
///
/// <remarks>
///   Indicates the account's ownership class as either personal or business.
/// </remarks>
/// 
public enum AccountClass {
  /// <summary>Personal</summary>
  acPersonal = 0,
  /// <summary>Business</summary>
  acBusiness = 1,

}


/// <summary>
///   The recurring account's type.
/// </summary>
///
/// <remarks>
///   Indicates the account type as either Checking or Savings.
/// </remarks>
/// 
public enum AccountTypes {
  /// <summary>Checking account</summary>
  atChecking = 0,
  /// <summary>Savings account</summary>
  atSavings = 1,

}


/// <summary>
///   The verification mode.
/// </summary>
///
/// <remarks>
///   Determines how the totals of the ACH file should be verified.
/// </remarks>
/// 
public enum AchconverterVerifyModes {
  /// <summary>Validate Totals</summary>
  vmValidateTotals = 0,
  /// <summary>Compute Totals</summary>
  vmComputeTotals = 1,
  /// <summary>No Validation</summary>
  vmNoValidation = 2,

}


/// <summary>
///   CVV presence levels.
/// </summary>
///
/// <remarks>
///   This type defines the various possible levels of CVV presence.
/// </remarks>
/// 
public enum CCCVVPresences {
  /// <summary>Not Provided</summary>
  cvpNotProvided = 0,
  /// <summary>Provided</summary>
  cvpProvided = 1,
  /// <summary>Cardholder Unreadable (payment card illegibility)</summary>
  cvpIllegible = 2,
  /// <summary>Card Not Issued (as per card issuer's instructions)</summary>
  cvpNotOnCard = 3,

}


/// <summary>
///   The card type.
/// </summary>
///
/// <remarks>
///   This property indicates the card type.
/// </remarks>
/// 
public enum CardvalidatorCardTypes {
  /// <summary>Unknown</summary>
  vctUnknown = 0,
  /// <summary>Visa Card</summary>
  vctVisa = 1,
  /// <summary>MasterCard</summary>
  vctMasterCard = 2,
  /// <summary>American Express</summary>
  vctAmex = 3,
  /// <summary>Discover Card</summary>
  vctDiscover = 4,
  /// <summary>Diner's Club Card</summary>
  vctDiners = 5,
  /// <summary>JCB Card</summary>
  vctJCB = 6,
  /// <summary>Visa Electron Card</summary>
  vctVisaElectron = 7,
  /// <summary>Maestro Card</summary>
  vctMaestro = 8,
  /// <summary>China Union Pay Card</summary>
  vctCUP = 9,
  /// <summary>Laser Card</summary>
  vctLaser = 10,

}


/// <summary>
///   The type of track data.
/// </summary>
///
/// <remarks>
///   This property indicates the type of track data.
/// </remarks>
/// 
public enum CardvalidatorTrackTypes {
  /// <summary>Unknown</summary>
  ttUnknown = 0,
  /// <summary>Track 1 Data</summary>
  ttTrack1 = 1,
  /// <summary>Track 2 Data</summary>
  ttTrack2 = 2,

}


/// <summary>
///   The type of certificate store.
/// </summary>
///
/// <remarks>
///   This type is used when specifying the type of certificate store to be opened.
/// </remarks>
/// 
public enum CertStoreTypes {
  /// <summary>User certificate store.<p>Remotely accessible: No.</p><p>This store may be accessed by the user only (on *nix, this is <i>~/.sstp/cstUser.pfx</i>).</p></summary>
  cstUser = 0,
  /// <summary>Machine certificate store. <p>Remotely accessible: No.</p><p>Shared across all users (on *nix, this is <i>/opt/sstp/cstMachine.pfx</i>).</p></summary>
  cstMachine = 1,
  /// <summary>PFX certificate store identified by a path. <p>Remotely accessible: Yes.</p><p>Password must be specified.</p></summary>
  cstPFXFile = 2,
  /// <summary>PFX certificate store identified by a blob. <p>Remotely accessible: Yes.</p><p>Password must be specified.</p></summary>
  cstPFXBlob = 3,
  /// <summary>JKS certificate store identified by a path. <p>Remotely accessible: Yes.</p><p>Password must be specified.</p></summary>
  cstJKSFile = 4,
  /// <summary>JKS certificate store identified by a blob. <p>Remotely accessible: Yes.</p><p>Password must be specified.</p></summary>
  cstJKSBlob = 5,
  /// <summary>PEM certificate store identified by a path (private key required). <p>Remotely accessible: No (use PEMKEY_BLOB or XML_FILE to allow remote access).</p></summary>
  cstPEMKeyFile = 6,
  /// <summary>PEM certificate store identified by a blob (private key required). <p>Remotely accessible: Yes.</p></summary>
  cstPEMKeyBlob = 7,
  /// <summary>PEM or DER certificate store identified by a path (public key required). <p>Remotely accessible: No.</p></summary>
  cstPublicKeyFile = 8,
  /// <summary>PEM or DER certificate store identified by a blob (public key required). <p>Remotely accessible: No.</p></summary>
  cstPublicKeyBlob = 9,
  /// <summary>Not supported. <p>Remotely accessible: No.</p></summary>
  cstSSHPublicKeyBlob = 10,
  /// <summary>PKCS7 certificate store identified by a path. <p>Remotely accessible: Yes.</p>Contains certificates but no private keys.  Can be PKCS7 Base64 (PEM) or PKCS7 DER.</summary>
  cstP7BFile = 11,
  /// <summary>PKCS7 certificate store identified by a blob. <p>Remotely accessible: Yes.</p>Contains certificates but no private keys.  Can be PKCS7 Base64 (PEM) or PKCS7 DER.</summary>
  cstP7BBlob = 12,
  /// <summary>SSH-styled public key certificate store identified by a path. <p>Remotely accessible: Yes.</p>Contains certificates but no private keys.  Can be SSH RFC-styled.</summary>
  cstSSHPublicKeyFile = 13,
  /// <summary>PUTTY-styled certificate store identified by a path. <p>Remotely accessible: Yes.</p>Also can contain a private key.</summary>
  cstPPKFile = 14,
  /// <summary>PUTTY-styled certificate store identified by a blob. <p>Remotely accessible: Yes.</p>Also can contain a private key.</summary>
  cstPPKBlob = 15,
  /// <summary>XML key container identified by a path. <p>Remotely accessible: Yes.</p>This store can contain a certificate with or without a private key.</summary>
  cstXMLFile = 16,
  /// <summary>XML key container identified by a blob. <p>Remotely accessible: Yes.</p>This store can contain a certificate with or without a private key.</summary>
  cstXMLBlob = 17,

}


/// <summary>
///   The Check21 collection type.
/// </summary>
///
/// <remarks>
///   This property indicate the type of collection being used in a Check21 message.
/// </remarks>
/// 
public enum Check21CollectionTypes {
  /// <summary>Forward Collection with Info Only (courtesy checks)</summary>
  ctForwardInfo = 1,
  /// <summary>Forward Collection to Federal Reserve Processor for Check Presentment</summary>
  ctFowardPresentment = 2,
  /// <summary>Forward Collection with Same Day Clearing Payment</summary>
  ctForwardSameDay = 3,
  /// <summary>Operator Defined</summary>
  ctNoDetail = 20,

}


/// <summary>
///   The type of records being sent in a cash letter.
/// </summary>
///
/// <remarks>
///   This property defines the type of records being sent in the cash letter.
/// </remarks>
/// 
public enum Check21RecordTypes {
  /// <summary>Items Other than Checks</summary>
  rtNoChecks = 0,
  /// <summary>Check Records without Image Data</summary>
  rtChecksNoImages = 1,
  /// <summary>All Checks with Images</summary>
  rtChecksAndImages = 2,
  /// <summary>All Images (cash letter does not contain checks)</summary>
  rtImagesForCashLetter = 3,

}


/// <summary>
///    The SSLStartMode type.
/// </summary>
/// 
/// <remarks>
///   Determines how InPay should start a secure connection.
/// </remarks>
public enum Check21SSLStartModes {
  /// <summary>Automatic. InPay will automatically pick implicit or explicit.</summary>
  sslAutomatic = 0,
  /// <summary>Implicit, as in HTTPS.</summary>
  sslImplicit = 1,
  /// <summary>Explicit, as in AUTH TLS.</summary>
  sslExplicit = 2,
  /// <summary>None. Connect in the clear.</summary>
  sslNone = 3,

}


/// <summary>
///    The compression algorithm used.
/// </summary>
/// 
/// <remarks>
///   The compression algorithm used in this image.
/// </remarks>
public enum CompressionTypes {
  /// <summary>Group 3 2D encoding as described by ITU-T T.4 Facsimile standards.</summary>
  icFacsimile = 0,
  /// <summary>Baseline JPEG as described by ITU-T T.81 Facsimile standards.</summary>
  icJPEG = 1,
  /// <summary>Raw facsimile data in Arithmetic Bi-level Image Coding format.</summary>
  icABIC = 2,
  /// <summary>Portable Network Graphics (.png).</summary>
  icPNG = 21,
  /// <summary>Joint Bi-Level Image Encoding (.jbg).</summary>
  icJBIG = 22,
  /// <summary>JPEG2000 (.jp2, .jpx, .jpf, .j2k).</summary>
  icJPEG2000 = 23,

}

}
