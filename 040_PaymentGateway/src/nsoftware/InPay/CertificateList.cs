/*
 * Presents an untyped IList of Certificate2 objects as a typed list of Certificate wrappers.
 * Values going in are unwrapped to their inner Certificate2 before being stored. Values coming out
 * are wrapped again on each read, so two reads of one index give different Certificate objects
 * over the same inner instance. Contains, IndexOf and Remove compare the unwrapped inner objects,
 * so matching depends on the inner type's equality. A read-only flag set at construction blocks
 * each mutating member, and CertificateEnumerator wraps items as they are enumerated.
 */
namespace nsoftware.InPay {
  using System;
  using System.Collections;
  using System.Collections.Generic;
  using PaymentGateway;

  public sealed class CertificateList: Object, ICloneable, IList<Certificate>, ICollection<Certificate>, IEnumerable<Certificate>, IList, ICollection, IEnumerable {
    private IList m_List = null;
    private bool readOnly = false;

    /// <summary>
    /// Holds the given list without copying it, so changes made to that list elsewhere show through
    /// this view.
    /// </summary>
    internal CertificateList(IList list, bool readOnly) {
      m_List = list;
      this.readOnly = readOnly;
    }
    public void Add(Certificate value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Add(UnwrapHelper(value));
    }
    public bool Contains(Certificate value) {
      return m_List.Contains(UnwrapHelper(value));
    }
    public int IndexOf(Certificate value) {
      return m_List.IndexOf(UnwrapHelper(value));
    }
    public void Insert(int index, Certificate value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Insert(index, UnwrapHelper(value));
    }
    /// <summary>
    /// The untyped Remove returns nothing, so Contains is checked first to produce the bool; each
    /// call unwraps the value separately.
    /// </summary>
    public bool Remove(Certificate value) {
      if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
      bool result = m_List.Contains(UnwrapHelper(value));
      m_List.Remove(UnwrapHelper(value));
      return result;
    }
    /// <summary>
    /// Copying stops at the end of the array instead of throwing. Items from the typed enumerator
    /// are already Certificate, so WrapHelper returns them unchanged.
    /// </summary>
    public void CopyTo(Certificate[] array, int index) {
      IEnumerator e = GetEnumerator();
      while (e.MoveNext() && index < array.Length)
        array.SetValue(WrapHelper((Certificate)e.Current), index++);
    }
    public new IEnumerator<Certificate> GetEnumerator() {
      return new CertificateEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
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
    public void CopyTo(Array array, int index) {
      IEnumerator e = m_List.GetEnumerator();
      while (e.MoveNext() && index < array.Length)
        array.SetValue(WrapHelper(e.Current), index++);
    }

    /// <summary>
    /// A Certificate passes through; anything else is cast to Certificate2 and wrapped in a new
    /// Certificate, so a value of any other type throws InvalidCastException.
    /// </summary>
    static object Wrap(object o) { return (o is Certificate) ? o : new Certificate((Certificate2) o); }
    /// <summary>
    /// Inverse of Wrap: a Certificate2 passes through; otherwise the value must be a Certificate,
    /// and its inner instance is what gets stored.
    /// </summary>
    static object Unwrap(object o) { return (o is Certificate2) ? o : ((Certificate) o).Unwrap(); }
    object WrapHelper(object o) { return o == null ? null : Wrap(o); }
    object UnwrapHelper(object o) { return o == null ? null : Unwrap(o); }

    public int Count { get { return m_List.Count; } }
    public bool IsSynchronized { get { return m_List.IsSynchronized; } }
    public object SyncRoot { get { return m_List.SyncRoot; } }

    /// <summary>
    /// Adds a clone of each item rather than the item itself, so this list stores the inner object
    /// of a copy; a read-only target throws at the first Add.
    /// </summary>
    public void AddRange(CertificateList coll) {
      foreach (Certificate e in coll)
        Add((Certificate)e.Clone());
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

    public new Certificate this[int index] { get { return (Certificate) WrapHelper(m_List[index]); }
                                        set {
                                    if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                                    m_List[index] = UnwrapHelper(value); } }
    IEnumerator IEnumerable.GetEnumerator() {
      return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
    }
    /// <summary>
    /// Builds a new ObjectList from the unwrapped clone of each item and keeps the read-only flag,
    /// so a read-only list clones to a read-only list.
    /// </summary>
    public object Clone() {
      PaymentGateway.ObjectList list = new PaymentGateway.ObjectList();
	  for (int i = 0; i < Count; ++i) {
        list.Add(UnwrapHelper(this[i].Clone()));
      }
      return new CertificateList(list, readOnly);
    }
  }

  /// <summary>
  /// Wraps each element when Current is read, using the delegate the list passes in. Dispose drops
  /// the inner enumerator, after which MoveNext throws NullReferenceException.
  /// </summary>
  public class CertificateEnumerator: Object, IEnumerator<Certificate> {
    private WrapDelegate Wrap;
    private IEnumerator m_Enumerator = null;
    internal CertificateEnumerator(IEnumerator enumerator, WrapDelegate wrap) {
      m_Enumerator = enumerator;
      Wrap = wrap;
    }
    protected object WrapHelper(object o) { return o == null ? null: Wrap(o); }
    public Certificate Current { get { return (Certificate) WrapHelper(m_Enumerator.Current); } }
    object IEnumerator.Current { get { return WrapHelper(m_Enumerator.Current); } }
    public bool MoveNext() { return m_Enumerator.MoveNext(); }
    public void Reset() { m_Enumerator.Reset(); }
    public new void Dispose() { m_Enumerator = null; }
  }
}
