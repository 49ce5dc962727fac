/*
 * Presents one check record as typed properties that read and write slots of a backing
 * SymbolTable. It also provides a list and an enumerator that present an untyped IList of such
 * tables as CheckDetail items. Every property accessor forwards to one SymbolTable method and
 * rethrows any CodedException as InPayException, so callers deal with a single exception type.
 * CheckDetailList stores only the backing tables: values are unwrapped on the way in and wrapped
 * in a new CheckDetail on the way out. As a result, two reads of the same index give different
 * wrappers over one shared table. Clone on either type copies through the backing table's Clone.
 */
using System;
using PaymentGateway;

namespace nsoftware.InPay
{

#region CheckDetail
/// <summary>
/// ExpandableObjectConverter lets a property grid show an instance as an expandable node listing
/// its properties instead of a single text value.
/// </summary>
[System.ComponentModel.TypeConverterAttribute(typeof(System.ComponentModel.ExpandableObjectConverter))]
public class CheckDetail : ICloneable, IDisposable, IDescriptiveProps
{
  /// <summary>
  /// Backing store for every property; Dispose sets it to null, after which any property access
  /// fails with a NullReferenceException rather than an InPayException.
  /// </summary>
  private SymbolTable obj = null;

  public CheckDetail()
  {
      // A standalone record gets its own table, so it is not tied to any list until it is added to
      // one.
      obj = new SymbolTable();
  }

  /// <summary>
  /// Wraps an existing table without copying it, which is how the list hands out items: edits made
  /// through the returned wrapper change the table stored in the list.
  /// </summary>
  internal CheckDetail(SymbolTable obj)
  {
      this.obj = obj;
  }

  /// <summary>
  /// Returns the live backing table, not a copy; the list stores this object, so a record added to
  /// a list keeps sharing state with the CheckDetail that was added.
  /// </summary>
  internal SymbolTable Unwrap()
  {
      return obj;
  }

  /// <summary>
  /// DefaultValue only tells designers and serializers which value counts as unchanged; it does not
  /// set the initial value, which comes from the backing table.
  /// </summary>
  [System.ComponentModel.DefaultValue("")]
  public string Amount
  {
      get
      {
          try
          {
            return obj.ReadTag();
          }
          catch(CodedException E)
          {
            // The library-level CodedException is wrapped in an InPayException, a pattern that
            // every accessor below repeats so callers catch one exception type.
            throw new InPayException(E);
          }
      }
      set
      {
          try
          {
            obj.AddTag(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BackImageCreationDate
  {
      get
      {
          try
          {
            return obj.ReadTitle();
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
            obj.AddTitle(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// Raw bytes of the back image; this property and BackImageData read and write the same blob, so
  /// setting either one replaces what the other returns.
  /// </summary>
  public byte[] BackImageDataB
  {
      get
      {
          try
          {
            return obj.ReadBlob();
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
            // The incoming array is cloned before storing, so later changes to the caller's own
            // array do not alter the stored image; null is passed through as null.
            obj.AddBlob(value != null ? (byte[])value.Clone() : null);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  public string BackImageData
  {
      get
      {
          try
          {
            // Converts the shared blob to text with EncodingHelper, passing a setting read from
            // the backing table, so the same stored bytes can be read either as a string or as
            // byte[].
            return EncodingHelper.GetString(obj.ReadBlob(), obj.ReadEmpty());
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
            // The setter passes the same table setting for the reverse conversion, then overwrites
            // the blob that BackImageDataB also reads.
            obj.AddBlob(EncodingHelper.GetBytes(value, obj.ReadEmpty()));
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// Stores the part of backImageData that starts at offset and spans length bytes into the same
  /// blob as BackImageDataB; how a bad offset or length is handled is up to AddBlobSlice.
  /// </summary>
  public void SetBackImageData (byte[] backImageData, int offset, int length)
  {
      try
      {
        obj.AddBlobSlice(backImageData, offset, length);
      }
      catch(CodedException E)
      {
        throw new InPayException(E);
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BackImageFilename
  {
      get
      {
          try
          {
            return obj.ReadLabel();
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
            obj.AddLabel(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BackImageReferenceKey
  {
      get
      {
          try
          {
            return obj.ReadCode();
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
            obj.AddCode(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BOFDAccountNumber
  {
      get
      {
          try
          {
            return obj.ReadAlias();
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
            obj.AddAlias(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BOFDBranch
  {
      get
      {
          try
          {
            return obj.ReadNote();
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
            obj.AddNote(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BOFDConversionIndicator
  {
      get
      {
          try
          {
            return obj.ReadFilter();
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
            obj.AddFilter(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string BOFDRoutingNumber
  {
      get
      {
          try
          {
            return obj.ReadSuffix();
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
            obj.AddSuffix(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// The true default matters only to designers and serializers; the flag actually read always
  /// comes from the backing table.
  /// </summary>
  [System.ComponentModel.DefaultValue(true)]
  public bool BOFDTruncator
  {
      get
      {
          try
          {
            return obj.ReadFlagOne();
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
            obj.SetFlagOne(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue(true)]
  public bool CanRecreateImages
  {
      get
      {
          try
          {
            return obj.ReadFlagTwo();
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
            obj.SetFlagTwo(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string FrontImageCreationDate
  {
      get
      {
          try
          {
            return obj.ReadHint();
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
            obj.AddHint(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// Front-image counterpart of BackImageDataB: this property, FrontImageData and SetFrontImageData
  /// all share one binary slot, separate from the back image's blob.
  /// </summary>
  public byte[] FrontImageDataB
  {
      get
      {
          try
          {
            return obj.ReadBinary();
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
            // Cloned for the same reason as in the back-image setter: the stored bytes stay
            // independent of the caller's array.
            obj.AddBinary(value != null ? (byte[])value.Clone() : null);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  public string FrontImageData
  {
      get
      {
          try
          {
            return EncodingHelper.GetString(obj.ReadBinary(), obj.ReadEmpty());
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
            obj.AddBinary(EncodingHelper.GetBytes(value, obj.ReadEmpty()));
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  public void SetFrontImageData (byte[] frontImageData, int offset, int length)
  {
      try
      {
        obj.AddBinarySlice(frontImageData, offset, length);
      }
      catch(CodedException E)
      {
        throw new InPayException(E);
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string FrontImageFilename
  {
      get
      {
          try
          {
            return obj.ReadKey();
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
            obj.AddKey(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string FrontImageReferenceKey
  {
      get
      {
          try
          {
            return obj.ReadComment();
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
            obj.AddComment(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// Stored as an int in the backing table and cast to and from the enum in each direction.
  /// </summary>
  [System.ComponentModel.DefaultValue(CompressionTypes.icJPEG)]
  public CompressionTypes ImageCompression
  {
      get
      {
          try
          {
            // C# enum casts do not validate, so a stored int with no matching CompressionTypes
            // member comes back as an unnamed enum value rather than raising an error.
            return (CompressionTypes)obj.ReadVersion();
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
            obj.SetVersion((int)value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string ImageCreatorRoutingNumber
  {
      get
      {
          try
          {
            return obj.ReadValue();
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
            obj.AddValue(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue(ImageFormats.ifTIFF)]
  public ImageFormats ImageFormat
  {
      get
      {
          try
          {
            // Same int-to-enum round trip as ImageCompression, so an unmatched stored number is
            // also returned as an unnamed ImageFormats value.
            return (ImageFormats)obj.ReadFlags();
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
            obj.SetFlags((int)value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string MICRAuxOnUs
  {
      get
      {
          try
          {
            return obj.ReadRange();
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
            obj.AddRange(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string MICROnUs
  {
      get
      {
          try
          {
            return obj.ReadOption();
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
            obj.AddOption(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string MICRProcessingCode
  {
      get
      {
          try
          {
            return obj.ReadMapping();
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
            obj.AddMapping(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string MICRRoutingNumber
  {
      get
      {
          try
          {
            return obj.ReadTarget();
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
            obj.AddTarget(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string PayeeName
  {
      get
      {
          try
          {
            return obj.ReadFormat();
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
            obj.AddFormat(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  [System.ComponentModel.DefaultValue("")]
  public string SequenceNumber
  {
      get
      {
          try
          {
            return obj.ReadSource();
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
            obj.AddSource(value);
          }
          catch(CodedException E)
          {
            throw new InPayException(E);
          }
      }
  }

  /// <summary>
  /// Releases the backing table only if it implements IDisposable, then drops the reference. A
  /// wrapper obtained from a list shares its table with that list, so disposing it affects the
  /// stored entry too.
  /// </summary>
  public void Dispose()
  {
    if(obj != null && obj is IDisposable)
    {
      ((IDisposable)(object)obj).Dispose();
    }
    // Because the field is nulled, a second Dispose call sees null and does nothing.
    obj = null;
  }

  /// <summary>
  /// Wraps whatever SymbolTable.Clone returns in a new CheckDetail; calling this after Dispose
  /// throws, because obj is null.
  /// </summary>
  public object Clone()
  {
      return new CheckDetail((SymbolTable)obj.Clone());
  }

  /// <summary>
  /// Forwards to the backing table when it supports IDescriptiveProps and otherwise reports no
  /// properties; EditorBrowsable(Never) hides the member from IntelliSense.
  /// </summary>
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
    // Without IDescriptiveProps on the table, the record reports that nothing needs serializing.
    if(obj is IDescriptiveProps)
      return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
    return false;
  }
}

#endregion

#region CheckDetailList

/// <summary>
/// Typed list view over an untyped IList: callers work with CheckDetail objects, while the inner
/// list only ever receives unwrapped SymbolTable entries or null.
/// </summary>
public sealed class CheckDetailList : ICloneable, System.Collections.Generic.IList<CheckDetail>, System.Collections.IList
{
  /// <summary>
  /// The inner list is kept, not copied, so changes made through this view are visible to the code
  /// that passed it in.
  /// </summary>
  private System.Collections.IList m_List = null;
  /// <summary>
  /// Fixed at construction; every mutating member checks it and throws NotSupportedException, while
  /// reads and enumeration are always allowed.
  /// </summary>
  private bool readOnly = false;

  /// <summary>
  /// Internal, so only this assembly can build a list over an inner collection.
  /// </summary>
  internal CheckDetailList(System.Collections.IList list, bool readOnly)
  {
      m_List = list;
      this.readOnly = readOnly;
  }

  #region IList<CheckDetail> Members

  public void Add(CheckDetail value)
  {
    if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Add(UnwrapHelper(value));
  }

  public bool Contains(CheckDetail value)
  {
    // Compares unwrapped tables, so a CheckDetail read from this list is found even though it is a
    // different wrapper instance from any other read of that index.
    return m_List.Contains(UnwrapHelper(value));
  }

  public int IndexOf(CheckDetail value)
  {
    return m_List.IndexOf(UnwrapHelper(value));
  }

  public void Insert(int index, CheckDetail value)
  {
    if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    m_List.Insert(index, UnwrapHelper(value));
  }

  public bool Remove(CheckDetail value)
  {
    if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
    // Membership is checked first because IList.Remove returns nothing; the result tells the
    // caller whether an entry was removed, and only the first occurrence goes.
    bool contains = m_List.Contains(UnwrapHelper(value));
    m_List.Remove(UnwrapHelper(value));
    return contains;
  }

  /// <summary>
  /// Copies through the typed enumerator, whose items are already CheckDetail, so WrapHelper
  /// returns them unchanged. Copying stops silently when the array runs out: five items, an array
  /// of length 3 and index 1 fill slots 1 and 2 only.
  /// </summary>
  public void CopyTo(CheckDetail[] array, int index)
  {
    System.Collections.IEnumerator enumerator = GetEnumerator();
    while(enumerator.MoveNext() && index < array.Length)
      array.SetValue(WrapHelper(enumerator.Current), index++);
  }

  /// <summary>
  /// Wraps the inner list's enumerator, so a new CheckDetail is created for each item as Current is
  /// read.
  /// </summary>
  public System.Collections.Generic.IEnumerator<CheckDetail> GetEnumerator()
  {
    return new CheckDetailEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
  }

  #endregion

  #region IList Members

  /// <summary>
  /// The untyped overloads accept a CheckDetail, a raw SymbolTable or null; any other type fails
  /// the cast in Unwrap with an InvalidCastException.
  /// </summary>
  public int Add(object value)
  {
      if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
      // Returns the inner list's index for the new entry, as IList.Add requires.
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

  /// <summary>
  /// Uses the same stopping rule as the typed CopyTo, but wraps raw tables taken from the inner
  /// enumerator.
  /// </summary>
  public void CopyTo(System.Array array, int index)
  {
    System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
    while(enumerator.MoveNext() && index < array.Length)
      array.SetValue(WrapHelper(enumerator.Current), index++);
  }

  #endregion


  /// <summary>
  /// Leaves an existing CheckDetail as is and otherwise wraps a table, so it works on both raw
  /// inner entries and already-wrapped enumerator output.
  /// </summary>
  private static object Wrap(object o)
  {
    if(o is CheckDetail)
      return o;
    return new CheckDetail((SymbolTable)o);
  }

  /// <summary>
  /// The inverse of Wrap: raw tables pass through, and wrappers give up their backing table.
  /// </summary>
  private static object Unwrap(object o)
  {
      if(o is SymbolTable)
          return o;
      return ((CheckDetail)o).Unwrap();
  }

  /// <summary>
  /// Null entries stay null in both directions instead of being wrapped or cast.
  /// </summary>
  private object WrapHelper(object o)
  {
      return o == null ? null : Wrap(o);
  }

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
  /// Clones each incoming item before adding, so this list gets new tables rather than those of
  /// coll. Add still enforces read-only, and an empty coll adds nothing.
  /// </summary>
  public void AddRange(CheckDetailList coll)
  {
      foreach(CheckDetail coln_item in coll)
          Add((CheckDetail)coln_item.Clone());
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
  /// Every get returns a new wrapper over the stored table, so two reads of one index are not
  /// reference-equal, but edits through either one reach the same entry.
  /// </summary>
  public CheckDetail this[int index]
  {
    get
    {
      return (CheckDetail)WrapHelper(m_List[index]);
    }
    set
    {
          if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
          m_List[index] = UnwrapHelper(value);
    }
  }

  /// <summary>
  /// Non-generic enumeration passes the same Wrap delegate as the typed enumerator.
  /// </summary>
  System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
  {
    return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
  }

  /// <summary>
  /// Builds a new inner ObjectList holding a clone of each entry's table and keeps the read-only
  /// flag, so the copy holds cloned tables rather than this list's own.
  /// </summary>
  public object Clone()
  {
    ObjectList l = new ObjectList();
    for(int i=0;i<Count;i++)
    {
      l.Add(UnwrapHelper(this[i].Clone()));
    }
    return new CheckDetailList(l, readOnly);
  }
}

/// <summary>
/// Adapts an untyped enumerator to IEnumerator&lt;CheckDetail&gt; by passing each Current through
/// the wrap delegate; MoveNext and Reset go straight to the inner enumerator.
/// </summary>
public class CheckDetailEnumerator : System.Collections.Generic.IEnumerator<CheckDetail>
{
  private WrapDelegate Wrap;
  private System.Collections.IEnumerator m_Enumerator = null;

  internal CheckDetailEnumerator(System.Collections.IEnumerator enumerator, WrapDelegate wrap)
  {
      m_Enumerator = enumerator;
      Wrap = wrap;
  }

  protected object WrapHelper(object o)
  {
    return o == null ? null : Wrap(o);
  }

  #region IEnumerator<CheckDetail> Members

  public CheckDetail Current
  {
    get
    {
      return (CheckDetail)WrapHelper(m_Enumerator.Current);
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

  /// <summary>
  /// Only drops the inner enumerator reference; any later MoveNext, Reset or Current throws a
  /// NullReferenceException.
  /// </summary>
  public void Dispose()
  {
    m_Enumerator = null;
  }

  #endregion

}

#endregion

} // end of namespace nsoftware.InPay
