/*
 * Wraps internal PaymentGateway objects (CardCore, RequestOptions, ItemDetails) in the public
 * CCCard, EPPaymentSchedule and EPRecurringResponse types, and exposes typed list views over
 * untyped inner lists of them. Each list stores the internal objects: writes unwrap a public value
 * to the object it holds, and reads wrap each stored object in a new public instance. Enumerators
 * do the same wrapping per element. A read-only flag fixed at construction blocks every mutating
 * list call. The two wrapper classes forward each property to the held object and rethrow
 * PaymentGateway.CodedException as InPayException; schedule properties are read-write, while
 * response properties are get-only.
 */
namespace nsoftware.InPay {

using System;
using System.ComponentModel;

// **** CCCard Collection
public sealed class CCCardList:ICloneable, System.Collections.Generic.IList<CCCard>, System.Collections.IList
{
	/// <summary>
	/// The inner list is kept by reference, not copied, so it is shared with whoever built this
	/// list, and changes made through either side show in both.
	/// </summary>
	private System.Collections.IList m_List;
	/// <summary>
	/// Set once in the constructor and checked before each structural change or element
	/// replacement; reads are never restricted.
	/// </summary>
	private bool readOnly;

	/// <summary>
	/// Only code inside the assembly can build a list, choosing both the backing list and whether
	/// it is read-only.
	/// </summary>
	internal CCCardList(System.Collections.IList list, bool readOnly)
	{
		m_List = list;
		this.readOnly = readOnly;
	}

	public void Add(CCCard value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		// Stores the object returned by the card's Unwrap, not the CCCard itself; a null value is
		// stored as null.
		m_List.Add(UnwrapHelper(value));
	}

	public bool Contains(CCCard value)
	{
		// Matching uses the unwrapped object and the inner list's own comparison, so a different
		// CCCard instance whose Unwrap returns the same core object still counts as present.
		return m_List.Contains(UnwrapHelper(value));
	}

	public int IndexOf(CCCard value)
	{
		return m_List.IndexOf(UnwrapHelper(value));
	}

	public void Insert(int index, CCCard value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}

	public bool Remove(CCCard value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		// IList.Remove returns nothing, so presence is tested first to produce the result. It is
		// true only when the value was found before removal.
		bool b = m_List.Contains(UnwrapHelper(value));
		m_List.Remove(UnwrapHelper(value));
		return b;
	}

	public void CopyTo(CCCard[] array, int index)
	{
		// The typed enumerator already yields CCCard instances, and WrapHelper passes them through
		// unchanged. Copying stops silently at the end of the array: with 5 items, an array of
		// length 4 and index 2, only the first 2 items land (at slots 2 and 3) and nothing is
		// thrown.
		System.Collections.IEnumerator enumerator = GetEnumerator();
		while (enumerator.MoveNext() && (index < array.Length))
			array.SetValue(WrapHelper(enumerator.Current), index++);
	}

	public System.Collections.Generic.IEnumerator<CCCard> GetEnumerator()
	{
		// Each call makes a fresh enumerator over the inner list. Elements are wrapped lazily,
		// once per read of Current.
		return new CCCardEnumerator(m_List.GetEnumerator(), new PaymentGateway.WrapDelegate(Wrap));
	}

	public int Add(object value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		// Returns whatever position the inner list's Add reports.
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
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}

	/// <summary>
	/// Indexer used when the list is handled as a non-generic IList; it wraps and unwraps exactly
	/// as the typed indexer does.
	/// </summary>
	object System.Collections.IList.this[int index]
	{
		get
		{
			return WrapHelper(m_List[index]);
		}
		set
		{
			if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List[index] = UnwrapHelper(value);
		}
	}

	public void Remove(object value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Remove(UnwrapHelper(value));
	}

	/// <summary>
	/// Unlike the typed overload, this walks the raw inner enumerator and wraps each element here.
	/// The same silent stop at the array's end applies.
	/// </summary>
	public void CopyTo(Array array, int index)
	{
		System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
		while (enumerator.MoveNext() && (index < array.Length))
			array.SetValue(WrapHelper(enumerator.Current), index++);
	}

	/// <summary>
	/// An element that is already a CCCard is returned as is. Anything else is cast to CardCore and
	/// wrapped in a new CCCard, so an element of another type fails with InvalidCastException. This
	/// method is the WrapDelegate handed to both enumerator kinds.
	/// </summary>
	static object Wrap(object o)
	{
		if (o is CCCard)
			return o;
		return new CCCard((PaymentGateway.CardCore)o);
	}

	/// <summary>
	/// Reverse of Wrap: a CardCore passes through, and any other value is cast to CCCard and its
	/// Unwrap result taken, so other types fail with InvalidCastException.
	/// </summary>
	static object Unwrap(object o)
	{
		if (o is PaymentGateway.CardCore)
			return o;
		return ((CCCard)o).Unwrap();
	}

	/// <summary>
	/// Null maps to null without calling Wrap, so null entries in the inner list read back as null.
	/// </summary>
	private object WrapHelper(object o)
	{
		return (o == null) ? null : Wrap(o);
	}

	private object UnwrapHelper(object o)
	{
		return (o == null) ? null : Unwrap(o);
	}

	/// <summary>
	/// Count, IsSynchronized and SyncRoot come straight from the inner list.
	/// </summary>
	public int Count { get {return m_List.Count;} }
	public bool IsSynchronized {get {return m_List.IsSynchronized;}}
	public object SyncRoot {get {return m_List.SyncRoot;}}


	/// <summary>
	/// Adds a clone of each item rather than the item itself, so the two lists hold separate
	/// elements. Each Add checks the read-only flag, so on a read-only target the first item
	/// throws, and nothing is added when coll is empty.
	/// </summary>
	public void AddRange(CCCardList coll)
	{
		foreach (CCCard item in coll)
		{
			Add((CCCard)item.Clone());
		}
	}

	public void Clear()
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Clear();
	}
	public bool IsFixedSize { get { return m_List.IsFixedSize;} }
	/// <summary>
	/// IsReadOnly reports only the flag, while IsFixedSize is taken from the inner list.
	/// </summary>
	public bool IsReadOnly { get { return readOnly;} }
	public void RemoveAt(int index)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.RemoveAt(index);
	}
	/// <summary>
	/// Each get builds a new CCCard around the stored object unless the element already is one, so
	/// two reads of one index need not return the same reference.
	/// </summary>
	public CCCard this[int index]
	{
		get
		{
			return (CCCard)WrapHelper(m_List[index]);
		}
		set
		{
			if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List[index] = UnwrapHelper(value);
		}
	}
	/// <summary>
	/// Non-generic enumeration uses PaymentGateway.WrappingEnumerator with the same Wrap delegate
	/// instead of CCCardEnumerator.
	/// </summary>
	System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
	{
		return new PaymentGateway.WrappingEnumerator(m_List.GetEnumerator(), new PaymentGateway.WrapDelegate(Wrap));
	}

	/// <summary>
	/// Builds a new ObjectList from a clone of each element, each unwrapped back to its core
	/// object, and keeps this list's read-only flag. For 3 cards the result holds 3 cloned core
	/// objects in the same order, and it has its own inner list.
	/// </summary>
	public object Clone()
	{
		PaymentGateway.ObjectList list = new PaymentGateway.ObjectList();
		for (int i = 0; i < Count; i++)
		{
			list.Add(UnwrapHelper(this[i].Clone()));
		}
		return new CCCardList(list, readOnly);
	}
	
}

// **** CCCard Enumerator
public class CCCardEnumerator: System.Collections.Generic.IEnumerator<CCCard>, System.Collections.IEnumerator
{
	/// <summary>
	/// Converts each raw element from the inner enumerator into a CCCard; the list passes its
	/// static Wrap here.
	/// </summary>
	private PaymentGateway.WrapDelegate Wrap;
	private System.Collections.IEnumerator m_Enumerator;

	internal CCCardEnumerator(System.Collections.IEnumerator enumerator, PaymentGateway.WrapDelegate wrap)
	{
		m_Enumerator = enumerator; Wrap = wrap;
	}

	/// <summary>
	/// Nulls are returned as null without calling the delegate.
	/// </summary>
	protected object WrapHelper(object o)
	{
		return (o == null) ? null : Wrap(o);
	}

	/// <summary>
	/// Each read of Current wraps again, so repeated reads at one position may give different
	/// CCCard instances over the same element.
	/// </summary>
	public CCCard Current
	{
		get
		{
			return (CCCard)WrapHelper(m_Enumerator.Current);
		}
	}

	object System.Collections.IEnumerator.Current
	{
		get
		{
			return WrapHelper(m_Enumerator.Current);
		}
	}

	/// <summary>
	/// MoveNext and Reset are forwarded unchanged, so position and reset support come from the
	/// inner enumerator.
	/// </summary>
	public bool MoveNext()
	{
		return m_Enumerator.MoveNext();
	}

	public void Reset()
	{
		m_Enumerator.Reset();
	}
	
	/// <summary>
	/// Only drops the inner enumerator without disposing it. Any later MoveNext, Reset or Current
	/// then has no enumerator to forward to.
	/// </summary>
	public void Dispose()
	{
		m_Enumerator = null;
	}
}


// **** EPPaymentSchedule
[TypeConverter(typeof(ExpandableObjectConverter))] public class EPPaymentSchedule: ICloneable, IDisposable, PaymentGateway.IDescriptiveProps
{
	internal static byte[] Payload;

	/// <summary>
	/// The held object behind every property. It is null after Dispose.
	/// </summary>
	PaymentGateway.RequestOptions obj = null;

	/// <summary>
	/// A schedule built here owns a new RequestOptions of its own.
	/// </summary>
	public EPPaymentSchedule()
	{
		this.obj = new PaymentGateway.RequestOptions();
	}

	/// <summary>
	/// Keeps the given object without copying it, so writes through this wrapper reach the caller's
	/// object and any list that stores it.
	/// </summary>
	internal EPPaymentSchedule(PaymentGateway.RequestOptions obj)
	{
		this.obj = obj;
	}

	/// <summary>
	/// Returns the held object itself; the list classes store this in their inner lists.
	/// </summary>
	internal PaymentGateway.RequestOptions Unwrap()
	{
		return this.obj;
	}

	/// <summary>
	/// Each property forwards to the matching getter or setter on the held object. It rethrows a
	/// PaymentGateway.CodedException as an InPayException built from it, and lets other exceptions
	/// pass. Any format rules for these strings are enforced, if at all, by the held object.
	/// </summary>
	[DefaultValue("")] public string EndDate
	{
		get
		{
			try{
				return obj.GetEndDate();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetEndDate(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
	}

	[DefaultValue("")] public string Frequency
	{
		get
		{
			try{
				return obj.GetFrequency();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetFrequency(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
	}
	[DefaultValue("")] public string FrequencyUnit
	{
		get
		{
			try{
				return obj.GetFrequencyUnit();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetFrequencyUnit(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
	}

	[DefaultValue("")] public string InitialAmount
	{
		get
		{
			try{
				return obj.GetInitialAmount();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetInitialAmount(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
	}

	[DefaultValue("")] public string RecurAmount
	{
		get
		{
			try{
				return obj.GetRecurAmount();}
			catch(PaymentGateway.CodedException ex){
				throw new InPayException(ex);
			}
		}
		set
		{
			try{
				obj.SetRecurAmount(value);}
			catch(PaymentGateway.CodedException ex){
				throw new InPayException(ex);
			}
		}
	}

	[DefaultValue("")] public string StartDate
	{
		get
		{
			try{
				return obj.GetStartDate();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetStartDate(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
	}

	/// <summary>
	/// The integer counts use the same forwarding; any range check is left to the held object.
	/// </summary>
	[DefaultValue(0)] public int TotalPayments
	{
		get
		{
			try{
				return obj.GetTotalPayments();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetTotalPayments(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}

	[DefaultValue(0)] public int TrialPayments
	{
		get
		{
			try{
				return obj.GetTrialPayments();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
			}
		set
		{
			try{
				obj.SetTrialPayments(value);
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}

	
	/// <summary>
	/// Disposes the held object only when it implements IDisposable, then clears the reference
	/// either way. A second call does nothing, but the wrapper must not be used after it.
	/// </summary>
	public void Dispose()
	{
		if (this.obj != null && obj is IDisposable)
			((IDisposable)this.obj).Dispose();
		this.obj = null;
	}

	/// <summary>
	/// Wraps the object returned by the held object's Clone in a new schedule.
	/// </summary>
	public object Clone()
	{
		return new EPPaymentSchedule((PaymentGateway.RequestOptions)obj.Clone());
	}

	[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public string[] GetDescriptiveProps()
	{
		// The query is passed to the held object when it implements the interface; otherwise it
		// returns an empty array, just as GetShouldSerialize then returns false.
		if ((object)this.obj is PaymentGateway.IDescriptiveProps)
			return ((PaymentGateway.IDescriptiveProps)(object)this.obj).GetDescriptiveProps();
		return new string[0];
	}

	[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public bool GetShouldSerialize()
	{
		if ((object)this.obj is PaymentGateway.IDescriptiveProps)
			return ((PaymentGateway.IDescriptiveProps)(object)this.obj).GetShouldSerialize();
		return false;
	}
	

}
// **** EPPaymentSchedule Collection
public sealed class EPPaymentScheduleList:ICloneable, System.Collections.Generic.IList<EPPaymentSchedule>, System.Collections.IList
{
	/// <summary>
	/// Same design as CCCardList, with RequestOptions as the stored type and EPPaymentSchedule as
	/// the wrapper.
	/// </summary>
	private System.Collections.IList m_List;
	private bool readOnly;

	internal EPPaymentScheduleList(System.Collections.IList list, bool readOnly)
	{
		m_List = list;
		this.readOnly = readOnly;
	}

	public void Add(EPPaymentSchedule value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Add(UnwrapHelper(value));
	}

	public bool Contains(EPPaymentSchedule value)
	{
		return m_List.Contains(UnwrapHelper(value));
	}

	public int IndexOf(EPPaymentSchedule value)
	{
		return m_List.IndexOf(UnwrapHelper(value));
	}

	public void Insert(int index, EPPaymentSchedule value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}

	public bool Remove(EPPaymentSchedule value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		// Presence is checked before removing, because the inner Remove cannot report it.
		bool b = m_List.Contains(UnwrapHelper(value));
		m_List.Remove(UnwrapHelper(value));
		return b;
	}

	public void CopyTo(EPPaymentSchedule[] array, int index)
	{
		System.Collections.IEnumerator enumerator = GetEnumerator();
		while (enumerator.MoveNext() && (index < array.Length))
			array.SetValue(WrapHelper(enumerator.Current), index++);
	}

	public System.Collections.Generic.IEnumerator<EPPaymentSchedule> GetEnumerator()
	{
		return new EPPaymentScheduleEnumerator(m_List.GetEnumerator(), new PaymentGateway.WrapDelegate(Wrap));
	}

	public int Add(object value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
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
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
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
			if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List[index] = UnwrapHelper(value);
		}
	}

	public void Remove(object value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Remove(UnwrapHelper(value));
	}

	public void CopyTo(Array array, int index)
	{
		System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
		while (enumerator.MoveNext() && (index < array.Length))
			array.SetValue(WrapHelper(enumerator.Current), index++);
	}

	/// <summary>
	/// Already-wrapped elements pass through; anything else must be a RequestOptions or the cast
	/// throws.
	/// </summary>
	static object Wrap(object o)
	{
		if (o is EPPaymentSchedule)
			return o;
		return new EPPaymentSchedule((PaymentGateway.RequestOptions)o);
	}

	static object Unwrap(object o)
	{
		if (o is PaymentGateway.RequestOptions)
			return o;
		return ((EPPaymentSchedule)o).Unwrap();
	}

	private object WrapHelper(object o)
	{
		return (o == null) ? null : Wrap(o);
	}

	private object UnwrapHelper(object o)
	{
		return (o == null) ? null : Unwrap(o);
	}

	public int Count { get {return m_List.Count;} }
	public bool IsSynchronized {get {return m_List.IsSynchronized;}}
	public object SyncRoot {get {return m_List.SyncRoot;}}


	public void AddRange(EPPaymentScheduleList coll)
	{
		foreach (EPPaymentSchedule item in coll)
		{
			Add((EPPaymentSchedule)item.Clone());
		}
	}

	public void Clear()
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Clear();
	}
	public bool IsFixedSize { get { return m_List.IsFixedSize;} }
	public bool IsReadOnly { get { return readOnly;} }
	public void RemoveAt(int index)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.RemoveAt(index);
	}
	/// <summary>
	/// The getter's new EPPaymentSchedule keeps the stored RequestOptions itself, so setting a
	/// property on it writes straight into the list's element, even when the list is read-only.
	/// </summary>
	public EPPaymentSchedule this[int index]
	{
		get
		{
			return (EPPaymentSchedule)WrapHelper(m_List[index]);
		}
		set
		{
			if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List[index] = UnwrapHelper(value);
		}
	}
	System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
	{
		return new PaymentGateway.WrappingEnumerator(m_List.GetEnumerator(), new PaymentGateway.WrapDelegate(Wrap));
	}

	/// <summary>
	/// Each element goes through EPPaymentSchedule.Clone, and UnwrapHelper then takes the cloned
	/// RequestOptions back out for storage.
	/// </summary>
	public object Clone()
	{
		PaymentGateway.ObjectList list = new PaymentGateway.ObjectList();
		for (int i = 0; i < Count; i++)
		{
			list.Add(UnwrapHelper(this[i].Clone()));
		}
		return new EPPaymentScheduleList(list, readOnly);
	}
	
}

// **** EPPaymentSchedule Enumerator
public class EPPaymentScheduleEnumerator: System.Collections.Generic.IEnumerator<EPPaymentSchedule>, System.Collections.IEnumerator
{
	/// <summary>
	/// Holds the list's Wrap, which turns each raw RequestOptions into an EPPaymentSchedule.
	/// </summary>
	private PaymentGateway.WrapDelegate Wrap;
	private System.Collections.IEnumerator m_Enumerator;

	internal EPPaymentScheduleEnumerator(System.Collections.IEnumerator enumerator, PaymentGateway.WrapDelegate wrap)
	{
		m_Enumerator = enumerator; Wrap = wrap;
	}

	protected object WrapHelper(object o)
	{
		return (o == null) ? null : Wrap(o);
	}

	public EPPaymentSchedule Current
	{
		get
		{
			return (EPPaymentSchedule)WrapHelper(m_Enumerator.Current);
		}
	}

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
	
	/// <summary>
	/// After this, the enumerator has nothing to forward MoveNext, Reset or Current to.
	/// </summary>
	public void Dispose()
	{
		m_Enumerator = null;
	}
}


// **** EPRecurringResponse
[TypeConverter(typeof(ExpandableObjectConverter))] public class EPRecurringResponse: ICloneable, IDisposable, PaymentGateway.IDescriptiveProps
{
	/// <summary>
	/// The held object; the public surface only reads from it, since every property here has a
	/// getter and no setter.
	/// </summary>
	PaymentGateway.ItemDetails obj = null;

	public EPRecurringResponse()
	{
		this.obj = new PaymentGateway.ItemDetails();
	}

	internal EPRecurringResponse(PaymentGateway.ItemDetails obj)
	{
		this.obj = obj;
	}

	internal PaymentGateway.ItemDetails Unwrap()
	{
		return this.obj;
	}

	/// <summary>
	/// Each getter forwards to the held object and turns a PaymentGateway.CodedException into an
	/// InPayException. Values change only through the held object.
	/// </summary>
	[DefaultValue("")] public string ApprovalCode
	{
		get
		{
			try{
				return obj.GetApprovalCode();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	/// <summary>
	/// Forwards to IsApproved and defaults to false.
	/// </summary>
	[DefaultValue(false)] public bool Approved
	{
		get
		{
			try{
				return obj.IsApproved();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string AVSResult
	{
		get
		{
			try{
				return obj.GetAvsResult();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}

	[DefaultValue("")] public string Code
	{
		get
		{
			try{
				return obj.GetCode();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}

	[DefaultValue("")] public string CVVResult
	{
		get
		{
			try{
				return obj.GetCvvResult();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string Data
	{
		get
		{
			try{
				return obj.GetData();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string ErrorCode
	{
		get
		{
			try{
				return obj.GetErrorCode();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string ErrorText
	{
		get
		{
			try{
				return obj.GetErrorText();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string InvoiceNumber
	{
		get
		{
			try{
				return obj.GetInvoiceNumber();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}

	[DefaultValue("")] public string ProcessorCode
	{
		get
		{
			try{
				return obj.GetProcessorCode();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string Text
	{
		get
		{
			try{
				return obj.GetText();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string TransactionId
	{
		get
		{
			try{
				return obj.GetTransactionId();
				}catch(PaymentGateway.CodedException ex){
					throw new InPayException(ex);
				}
		}
	}
	[DefaultValue("")] public string SubscriptionId
	{
		get
		{
			try{
				return obj.GetSubscriptionId();}
			catch(PaymentGateway.CodedException ex){
				throw new InPayException(ex);
			}
		}
	}

	
	/// <summary>
	/// The cast through object lets the IDisposable check run on the held instance's runtime type;
	/// the reference is cleared whether or not it was disposable.
	/// </summary>
	public void Dispose()
	{
		if (this.obj != null && (object)obj is IDisposable)
			((IDisposable)(object)this.obj).Dispose();
		this.obj = null;
	}

	/// <summary>
	/// Wraps the result of the held object's Clone in a new response.
	/// </summary>
	public object Clone()
	{
		return new EPRecurringResponse((PaymentGateway.ItemDetails)obj.Clone());
	}

	[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public string[] GetDescriptiveProps()
	{
		if ((object)this.obj is PaymentGateway.IDescriptiveProps)
			return ((PaymentGateway.IDescriptiveProps)(object)this.obj).GetDescriptiveProps();
		return new string[0];
	}

	[EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public bool GetShouldSerialize()
	{
		if ((object)this.obj is PaymentGateway.IDescriptiveProps)
			return ((PaymentGateway.IDescriptiveProps)(object)this.obj).GetShouldSerialize();
		return false;
	}
	

}
// **** EPRecurringResponse Collection
public sealed class EPRecurringResponseList:ICloneable, System.Collections.Generic.IList<EPRecurringResponse>, System.Collections.IList
{
	/// <summary>
	/// Same design as CCCardList, storing ItemDetails and exposing EPRecurringResponse.
	/// </summary>
	private System.Collections.IList m_List;
	private bool readOnly;

	internal EPRecurringResponseList(System.Collections.IList list, bool readOnly)
	{
		m_List = list;
		this.readOnly = readOnly;
	}

	public void Add(EPRecurringResponse value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Add(UnwrapHelper(value));
	}

	public bool Contains(EPRecurringResponse value)
	{
		return m_List.Contains(UnwrapHelper(value));
	}

	public int IndexOf(EPRecurringResponse value)
	{
		return m_List.IndexOf(UnwrapHelper(value));
	}

	public void Insert(int index, EPRecurringResponse value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Insert(index, UnwrapHelper(value));
	}

	public bool Remove(EPRecurringResponse value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		// The result is true only when the value was present before removal.
		bool b = m_List.Contains(UnwrapHelper(value));
		m_List.Remove(UnwrapHelper(value));
		return b;
	}

	public void CopyTo(EPRecurringResponse[] array, int index)
	{
		System.Collections.IEnumerator enumerator = GetEnumerator();
		while (enumerator.MoveNext() && (index < array.Length))
			array.SetValue(WrapHelper(enumerator.Current), index++);
	}

	public System.Collections.Generic.IEnumerator<EPRecurringResponse> GetEnumerator()
	{
		return new EPRecurringResponseEnumerator(m_List.GetEnumerator(), new PaymentGateway.WrapDelegate(Wrap));
	}

	public int Add(object value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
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
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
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
			if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List[index] = UnwrapHelper(value);
		}
	}

	public void Remove(object value)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Remove(UnwrapHelper(value));
	}

	public void CopyTo(Array array, int index)
	{
		System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
		while (enumerator.MoveNext() && (index < array.Length))
			array.SetValue(WrapHelper(enumerator.Current), index++);
	}

	/// <summary>
	/// Already-wrapped responses pass through; other elements must be ItemDetails or the cast
	/// throws.
	/// </summary>
	static object Wrap(object o)
	{
		if (o is EPRecurringResponse)
			return o;
		return new EPRecurringResponse((PaymentGateway.ItemDetails)o);
	}

	static object Unwrap(object o)
	{
		if (o is PaymentGateway.ItemDetails)
			return o;
		return ((EPRecurringResponse)o).Unwrap();
	}

	private object WrapHelper(object o)
	{
		return (o == null) ? null : Wrap(o);
	}

	private object UnwrapHelper(object o)
	{
		return (o == null) ? null : Unwrap(o);
	}

	public int Count { get {return m_List.Count;} }
	public bool IsSynchronized {get {return m_List.IsSynchronized;}}
	public object SyncRoot {get {return m_List.SyncRoot;}}


	public void AddRange(EPRecurringResponseList coll)
	{
		foreach (EPRecurringResponse item in coll)
		{
			Add((EPRecurringResponse)item.Clone());
		}
	}

	public void Clear()
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.Clear();
	}
	public bool IsFixedSize { get { return m_List.IsFixedSize;} }
	public bool IsReadOnly { get { return readOnly;} }
	public void RemoveAt(int index)
	{
		if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
		m_List.RemoveAt(index);
	}
	/// <summary>
	/// Getting an element wraps the stored ItemDetails through the constructor that keeps that same
	/// object, so each read gives a new wrapper over the stored item.
	/// </summary>
	public EPRecurringResponse this[int index]
	{
		get
		{
			return (EPRecurringResponse)WrapHelper(m_List[index]);
		}
		set
		{
			if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List[index] = UnwrapHelper(value);
		}
	}
	System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
	{
		return new PaymentGateway.WrappingEnumerator(m_List.GetEnumerator(), new PaymentGateway.WrapDelegate(Wrap));
	}

	/// <summary>
	/// The copy keeps the read-only flag and holds a cloned ItemDetails for each element, in order.
	/// </summary>
	public object Clone()
	{
		PaymentGateway.ObjectList list = new PaymentGateway.ObjectList();
		for (int i = 0; i < Count; i++)
		{
			list.Add(UnwrapHelper(this[i].Clone()));
		}
		return new EPRecurringResponseList(list, readOnly);
	}
	
}

// **** EPRecurringResponse Enumerator
public class EPRecurringResponseEnumerator: System.Collections.Generic.IEnumerator<EPRecurringResponse>, System.Collections.IEnumerator
{
	/// <summary>
	/// Wraps each raw ItemDetails as it is read; nulls skip the delegate.
	/// </summary>
	private PaymentGateway.WrapDelegate Wrap;
	private System.Collections.IEnumerator m_Enumerator;

	internal EPRecurringResponseEnumerator(System.Collections.IEnumerator enumerator, PaymentGateway.WrapDelegate wrap)
	{
		m_Enumerator = enumerator; Wrap = wrap;
	}

	protected object WrapHelper(object o)
	{
		return (o == null) ? null : Wrap(o);
	}

	public EPRecurringResponse Current
	{
		get
		{
			return (EPRecurringResponse)WrapHelper(m_Enumerator.Current);
		}
	}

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
	
	/// <summary>
	/// Only clears the reference; the inner enumerator is not disposed.
	/// </summary>
	public void Dispose()
	{
		m_Enumerator = null;
	}
}

}
