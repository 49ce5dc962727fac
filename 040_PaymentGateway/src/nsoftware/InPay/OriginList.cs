/*
 * Presents an untyped IList holding FourPartBuffer objects as a typed list of Origin wrappers,
 * using the same scheme as CertificateList. Values are unwrapped through Origin.Unwrap before
 * storage. A stored FourPartBuffer is wrapped in a new Origin on every read, so repeated reads of
 * one index give different Origin objects. Membership tests act on the stored values. A read-only
 * flag fixed at construction makes each mutating member throw NotSupportedException, and
 * OriginEnumerator wraps items as they are read.
 */
namespace nsoftware.InPay {
  using System;
  using System.Collections;
  using System.Collections.Generic;
  using PaymentGateway;

  public sealed class OriginList: Object, ICloneable, IList<Origin>, ICollection<Origin>, IEnumerable<Origin>, IList, ICollection, IEnumerable {
    private IList m_List = null;
    private bool readOnly = false;

    /// <summary>
    /// The list is adopted, not copied; the read-only flag guards only the calls made through this
    /// wrapper.
    /// </summary>
    internal OriginList(IList list, bool readOnly) {
      m_List = list;
      this.readOnly = readOnly;
    }
    public void Add(Origin value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Add(UnwrapHelper(value));
    }
    public bool Contains(Origin value) {
      return m_List.Contains(UnwrapHelper(value));
    }
    public int IndexOf(Origin value) {
      return m_List.IndexOf(UnwrapHelper(value));
    }
    public void Insert(int index, Origin value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Insert(index, UnwrapHelper(value));
    }
    /// <summary>
    /// The result comes from a Contains check made before Remove, because the untyped Remove
    /// reports nothing back.
    /// </summary>
    public bool Remove(Origin value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      bool result = m_List.Contains(UnwrapHelper(value));
      m_List.Remove(UnwrapHelper(value));
      return result;
    }
    /// <summary>
    /// Stops at the end of the array without an error; index is the first array slot written and
    /// advances once per element.
    /// </summary>
    public void CopyTo(Origin[] array, int index) {
      IEnumerator e = GetEnumerator();
      while (e.MoveNext() && index < array.Length)
        array.SetValue(WrapHelper((Origin)e.Current), index++);
    }
    public new IEnumerator<Origin> GetEnumerator() {
      return new OriginEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
    }
    public int Add(object value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      return m_List.Add(UnwrapHelper(value));
    }
    public bool Contains(object value) {
      return m_List.Contains(UnwrapHelper(value));
    }
    public int IndexOf(object value) {
      return m_List.IndexOf(UnwrapHelper(value));
    }
    public void Insert(int index, object value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Insert(index, UnwrapHelper(value));
    }
    object IList.this[int index] { get { return WrapHelper(m_List[index]); }
      							 set { 
                                    if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                                    m_List[index] = UnwrapHelper(value); } }

    public void Remove(object value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Remove(UnwrapHelper(value));
    }
    /// <summary>
    /// The untyped copy reads the stored list directly and wraps each element as it is written.
    /// </summary>
    public void CopyTo(Array array, int index) {
      IEnumerator e = m_List.GetEnumerator();
      while (e.MoveNext() && index < array.Length)
        array.SetValue(WrapHelper(e.Current), index++);
    }

    /// <summary>
    /// Origin values pass through; any other non-null value must be a FourPartBuffer, or the cast
    /// throws InvalidCastException.
    /// </summary>
    static object Wrap(object o) { return (o is Origin) ? o : new Origin((PaymentGateway.FourPartBuffer) o); }
    static object Unwrap(object o) { return (o is PaymentGateway.FourPartBuffer) ? o : ((Origin) o).Unwrap(); }
    /// <summary>
    /// Null stays null in both directions, so null entries can be stored and read back.
    /// </summary>
    object WrapHelper(object o) { return o == null ? null : Wrap(o); }
    object UnwrapHelper(object o) { return o == null ? null : Unwrap(o); }

    public int Count { get { return m_List.Count; } }
    public bool IsSynchronized { get { return m_List.IsSynchronized; } }
    public object SyncRoot { get { return m_List.SyncRoot; } }

    /// <summary>
    /// Adds a clone of each element rather than the element itself; a read-only target throws at
    /// the first Add.
    /// </summary>
    public void AddRange(OriginList coll) {
      foreach (Origin e in coll)
        Add((Origin)e.Clone());
    }
    public void Clear() {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Clear();
    }
    public bool IsFixedSize { get { return m_List.IsFixedSize; } }
    public bool IsReadOnly { get { return readOnly; } }
    public void RemoveAt(int index) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.RemoveAt(index);
    }

    public new Origin this[int index] { get { return (Origin) WrapHelper(m_List[index]); }
                                        set {
                                    if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                                    m_List[index] = UnwrapHelper(value); } }
    IEnumerator IEnumerable.GetEnumerator() {
      return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
    }
    /// <summary>
    /// Rebuilds the contents into a new ObjectList from each element's clone, unwrapped for
    /// storage, and carries over the read-only flag.
    /// </summary>
    public object Clone() {
      PaymentGateway.ObjectList list = new PaymentGateway.ObjectList();
	  for (int i = 0; i < Count; ++i) {
        list.Add(UnwrapHelper(this[i].Clone()));
      }
      return new OriginList(list, readOnly);
    }
  }

  /// <summary>
  /// Each read of Current builds a wrapper from the underlying current item through the list's Wrap
  /// delegate. After Dispose, the inner enumerator is null and further calls throw
  /// NullReferenceException.
  /// </summary>
  public class OriginEnumerator: Object, IEnumerator<Origin> {
    private WrapDelegate Wrap;
    private IEnumerator m_Enumerator = null;
    internal OriginEnumerator(IEnumerator enumerator, WrapDelegate wrap) {
      m_Enumerator = enumerator;
      Wrap = wrap;
    }
    protected object WrapHelper(object o) { return o == null ? null: Wrap(o); }
    public Origin Current { get { return (Origin) WrapHelper(m_Enumerator.Current); } }
    object IEnumerator.Current { get { return WrapHelper(m_Enumerator.Current); } }
    public bool MoveNext() { return m_Enumerator.MoveNext(); }
    public void Reset() { m_Enumerator.Reset(); }
    public new void Dispose() { m_Enumerator = null; }
  }
}
