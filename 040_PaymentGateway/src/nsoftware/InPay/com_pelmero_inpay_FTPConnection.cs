/*
 * Exposes FTP connection settings as properties over a TimeoutSettings object. It also supplies a
 * list and an enumerator that present an IList of such objects as FTPConnection items. Each
 * property forwards to one getter or setter on the backing object and rethrows a CodedException as
 * an InPayException. FTPConnectionList keeps only the backing objects in its inner list,
 * unwrapping values on the way in and wrapping each one in a new FTPConnection on the way out.
 * Edits made through an item read from the list therefore change the stored entry. Mutating list
 * members are blocked when the list was built read-only.
 */
using System;
using PaymentGateway;

namespace nsoftware.InPay
{

#region FTPConnection
[System.ComponentModel.TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
public class FTPConnection : ICloneable, IDisposable, IDescriptiveProps
{
  /// <summary>
  /// Backing store for every property; it is null after Dispose.
  /// </summary>
  private TimeoutSettings obj = null;

  public FTPConnection()
  {
      obj = new TimeoutSettings();
  }

  /// <summary>
  /// Wraps an existing backing object without copying it; the list uses this when handing out
  /// items.
  /// </summary>
  internal FTPConnection(TimeoutSettings obj)
  {
      this.obj = obj;
  }

  internal TimeoutSettings Unwrap()
  {
      return obj;
  }

  [System.ComponentModel.DefaultValue("")]
  public string Password
  {
      get
      {
          try
          {
            return obj.GetPassword();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            // The value is passed through as given; this class does no transformation of it.
            obj.SetPassword(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string RemoteFile
  {
      get
      {
          try
          {
            return obj.GetPath();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.SetPath(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string RemoteHost
  {
      get
      {
          try
          {
            return obj.GetHost();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.SetHost(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string RemotePath
  {
      get
      {
          try
          {
            // RemotePath reads and writes the backing object's realm slot, and RemoteFile its path
            // slot; the two are stored separately.
            return obj.GetRealm();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.SetRealm(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// DefaultValue(21) marks only the designer default; the value actually read comes from
  /// GetRetryCount on the backing object.
  /// </summary>
  [System.ComponentModel.DefaultValue(21)]
  public int RemotePort
  {
      get
      {
          try
          {
            return obj.GetRetryCount();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.SetRetryCount(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// Timeout likewise defaults to 60 for designers and is stored through SetTimeoutSeconds, with no
  /// range check in this class.
  /// </summary>
  [System.ComponentModel.DefaultValue(60)]
  public int Timeout
  {
      get
      {
          try
          {
            return obj.GetTimeoutSeconds();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.SetTimeoutSeconds(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string User
  {
      get
      {
          try
          {
            return obj.GetUsername();
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.SetUsername(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  public void Dispose()
  {
    if(obj != null && obj is IDisposable)
    {
      ((IDisposable)(object)obj).Dispose();
    }
    // The field is cleared even when the backing object is not disposable, so later property calls
    // fail with a NullReferenceException.
    obj = null;
  }

  public object Clone()
  {
      // The copy wraps whatever TimeoutSettings.Clone returns in a new FTPConnection.
      return new FTPConnection((TimeoutSettings)obj.Clone());
  }

  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  public string[] GetDescriptiveProps()
  {
    if(obj is IDescriptiveProps)
      return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
    return new string[0];
  }

  [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
  public bool GetShouldSerialize()
  {
    if(obj is IDescriptiveProps)
      return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
    return false;
  }
}

#endregion

#region FTPConnectionList

/// <summary>
/// Typed list view over an inner IList of TimeoutSettings objects; the inner list is shared, not
/// copied, with the code that created this wrapper.
/// </summary>
public sealed class FTPConnectionList : ICloneable, System.Collections.Generic.IList<FTPConnection>, System.Collections.IList
{
  private System.Collections.IList m_List = null;
  /// <summary>
  /// Set once at construction; only the mutating members check it.
  /// </summary>
  private bool readOnly = false;

  internal FTPConnectionList(System.Collections.IList list, bool readOnly)
  {
      m_List = list;
      this.readOnly = readOnly;
  }

  #region IList<FTPConnection> Members

  public void Add(FTPConnection value)
  {
    if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Add(UnwrapHelper(value));
  }

  public bool Contains(FTPConnection value)
  {
    return m_List.Contains(UnwrapHelper(value));
  }

  public int IndexOf(FTPConnection value)
  {
    return m_List.IndexOf(UnwrapHelper(value));
  }

  public void Insert(int index, FTPConnection value)
  {
    if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Insert(index, UnwrapHelper(value));
  }

  public bool Remove(FTPConnection value)
  {
    if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    // Reports whether the entry was present before removing its first occurrence, since the inner
    // IList.Remove returns nothing.
    bool contains = m_List.Contains(UnwrapHelper(value));
    m_List.Remove(UnwrapHelper(value));
    return contains;
  }

  public void CopyTo(FTPConnection[] array, int index)
  {
    System.Collections.IEnumerator enumerator = GetEnumerator();
    // Stops without error when the array is full: four items copied into an array of length 2 at
    // index 0 fill both slots, and the rest are left out.
    while(enumerator.MoveNext() && index < array.Length)
      array.SetValue(WrapHelper(enumerator.Current), index++);
  }

  public System.Collections.Generic.IEnumerator<FTPConnection> GetEnumerator()
  {
    return new FTPConnectionEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
  }

  #endregion

  #region IList Members

  public int Add(object value)
  {
      if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      // The object overloads accept an FTPConnection, a raw TimeoutSettings or null; anything else
      // throws an InvalidCastException in Unwrap.
      return m_List.Add(UnwrapHelper(value));
  }

  public bool Contains(object value)
  {
    return m_List.Contains(UnwrapHelper(value));
  }

  public int IndexOf(object value)
  {
    return m_List.IndexOf(UnwrapHelper(value));
  }

  public void Insert(int index, object value)
  {
      if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Insert(index, UnwrapHelper(value));
  }

  object System.Collections.IList.this[int index]
  {
    get
    {
      return WrapHelper(m_List[index]);
    }
    set
    {
          if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
          m_List[index] = UnwrapHelper(value);
    }
  }

  public void Remove(object value)
  {
      if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Remove(UnwrapHelper(value));
  }

  public void CopyTo(System.Array array, int index)
  {
    System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
    while(enumerator.MoveNext() && index < array.Length)
      array.SetValue(WrapHelper(enumerator.Current), index++);
  }

  #endregion


  /// <summary>
  /// Already-wrapped values pass through, so Wrap can be applied both to raw inner entries and to
  /// enumerator output.
  /// </summary>
  private static object Wrap(object o)
  {
    if(o is FTPConnection)
      return o;
    return new FTPConnection((TimeoutSettings)o);
  }

  private static object Unwrap(object o)
  {
      if(o is TimeoutSettings)
          return o;
      return ((FTPConnection)o).Unwrap();
  }

  private object WrapHelper(object o)
  {
      return o == null ? null : Wrap(o);
  }

  /// <summary>
  /// Null entries bypass both conversions and stay null.
  /// </summary>
  private object UnwrapHelper(object o)
  {
      return o == null ? null : Unwrap(o);
  }

  #region ICollection Members

  public int Count
  {
    get
    {
      return m_List.Count;
    }
  }

  public bool IsSynchronized
  {
    get
    {
      return m_List.IsSynchronized;
    }
  }

  public object SyncRoot
  {
    get
    {
      return m_List.SyncRoot;
    }
  }

  #endregion

  /// <summary>
  /// Clones each item before adding, so the entries added hold the backing objects returned by
  /// Clone rather than those of coll; a read-only target throws on the first Add.
  /// </summary>
  public void AddRange(FTPConnectionList coll)
  {
      foreach(FTPConnection coln_item in coll)
          Add((FTPConnection)coln_item.Clone());
  }

  public void Clear()
  {
      if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      m_List.Clear();
  }

  public bool IsFixedSize
  {
    get
    {
      return m_List.IsFixedSize;
    }
  }

  public bool IsReadOnly
  {
    get
    {
      return readOnly;
    }
  }

  public void RemoveAt(int index)
  {
      if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      m_List.RemoveAt(index);
  }

  /// <summary>
  /// Each get builds a new FTPConnection around the stored object, so two reads of an index are
  /// distinct wrappers over one entry.
  /// </summary>
  public FTPConnection this[int index]
  {
    get
    {
      return (FTPConnection)WrapHelper(m_List[index]);
    }
    set
    {
          if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
          m_List[index] = UnwrapHelper(value);
    }
  }

  System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
  {
    return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
  }

  /// <summary>
  /// The copy holds cloned backing objects in a new ObjectList and keeps the same read-only flag.
  /// </summary>
  public object Clone()
  {
    ObjectList l = new ObjectList();
    for(int i=0;i<Count;i++)
    {
      l.Add(UnwrapHelper(this[i].Clone()));
    }
    return new FTPConnectionList(l, readOnly);
  }
}

/// <summary>
/// Wraps each Current from the inner enumerator in an FTPConnection through the delegate; MoveNext
/// and Reset are forwarded unchanged.
/// </summary>
public class FTPConnectionEnumerator : System.Collections.Generic.IEnumerator<FTPConnection>
{
  private WrapDelegate Wrap;
  private System.Collections.IEnumerator m_Enumerator = null;

  internal FTPConnectionEnumerator(System.Collections.IEnumerator enumerator, WrapDelegate wrap)
  {
      m_Enumerator = enumerator;
      Wrap = wrap;
  }

  protected object WrapHelper(object o)
  {
    return o == null ? null : Wrap(o);
  }

  #region IEnumerator<FTPConnection> Members

  public FTPConnection Current
  {
    get
    {
      return (FTPConnection)WrapHelper(m_Enumerator.Current);
    }
  }

  #endregion

  #region IEnumerator Members

  object System.Collections.IEnumerator.Current
  {
    get
    {
      return WrapHelper(m_Enumerator.Current);
    }
  }

  public bool MoveNext()
  {
    return m_Enumerator.MoveNext();
  }

  public void Reset()
  {
    m_Enumerator.Reset();
  }

  #endregion

  #region IDisposable Members

  public void Dispose()
  {
    // Only releases the reference; using the enumerator afterwards throws a
    // NullReferenceException.
    m_Enumerator = null;
  }

  #endregion

}

#endregion

} // end of namespace nsoftware.InPay
