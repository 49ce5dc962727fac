/*
 * Presents a line item's codes, description, quantity, unit, cost, discount, tax and total values,
 * with all state kept in a private BillToAddress core. EPLineItem forwards each property to that
 * core and turns a CodedException into an InPayException. EPLineItemList keeps only cores in an
 * underlying IList. Values passed in are unwrapped to their core, and values read out are wrapped
 * in a new EPLineItem on every read. EPLineItemEnumerator applies the same wrap delegate while
 * walking that IList, so both the indexer and enumeration return wrappers.
 */
namespace nsoftware.InPay {
	using System;
	using System.ComponentModel;

	using PaymentGateway;

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class EPLineItem : ICloneable, IDisposable, IDescriptiveProps {
		/// <summary>
		/// Holds every line item field; the wrapper adds only exception translation around each
		/// call.
		/// </summary>
		private BillToAddress obj = null;
		public EPLineItem() {
			obj = new BillToAddress();
		}

		/* Used for internal wrapping */
		internal EPLineItem(BillToAddress obj) {
			// Stores the core without copying, which is how the list's Wrap gives callers a live
			// view of an item it holds.
			this.obj = obj;
		}

		internal BillToAddress Unwrap() {
			return obj;
		}

		#region " Properties / Events "
		[DefaultValue("")]
		public string CommodityCode {
			get {
				try {
					return obj.GetCommodityCode();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetCommodityCode(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Description {
			get {
				try {
					return obj.GetDescription();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetDescription(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		/// <summary>
		/// Amounts and rates pass through as strings; this wrapper does no parsing, rounding or
		/// formatting of them.
		/// </summary>
		[DefaultValue("")]
		public string DiscountAmount {
			get {
				try {
					return obj.GetDiscountAmount();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetDiscountAmount(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string DiscountRate {
			get {
				try {
					return obj.GetDiscountRate();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetDiscountRate(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Name {
			get {
				try {
					return obj.GetName();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetName(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string ProductCode {
			get {
				try {
					return obj.GetProductCode();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetProductCode(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		/// <summary>
		/// Quantity goes to the core unchanged; no range check is made at this level, so zero or
		/// negative values reach the core as given.
		/// </summary>
		[DefaultValue(0)]
		public int Quantity {
			get {
				try {
					return obj.GetQuantity();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetQuantity(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		/// <summary>
		/// The core exposes this flag through IsTaxable rather than a Get-prefixed method.
		/// </summary>
		[DefaultValue(false)]
		public bool Taxable {
			get {
				try {
					return obj.IsTaxable();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetTaxable(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string TaxAmount {
			get {
				try {
					return obj.GetTaxAmount();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetTaxAmount(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string TaxRate {
			get {
				try {
					return obj.GetTaxRate();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetTaxRate(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string TaxType {
			get {
				try {
					return obj.GetTaxType();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetTaxType(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Total {
			get {
				try {
					return obj.GetTotal();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetTotal(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string UnitCost {
			get {
				try {
					return obj.GetUnitCost();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetUnitCost(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Units {
			get {
				try {
					return obj.GetUnits();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetUnits(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		#endregion

		#region " Methods "

		/// <summary>
		/// Casting through object lets the IDisposable cast compile regardless of how BillToAddress
		/// is declared. The core is disposed only if it implements the interface, and obj is
		/// cleared in both cases.
		/// </summary>
		public void Dispose() {
			if(obj != null && obj is IDisposable) {
				((IDisposable)(object)obj).Dispose();
			}
			obj = null;
		}

		/// <summary>
		/// Clones the core and wraps the result in a new EPLineItem, leaving this wrapper
		/// untouched.
		/// </summary>
		public Object Clone() {
			return new EPLineItem((BillToAddress)obj.Clone());
		}
		#endregion
		#region " Reflected methods "
		/// <summary>
		/// Defers to the core when it implements IDescriptiveProps; otherwise there are no
		/// descriptive properties and nothing to serialize.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetDescriptiveProps() {
			if(obj is IDescriptiveProps) {
				return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
			}
			else return new string[] { };
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool GetShouldSerialize() {
			if(obj is IDescriptiveProps) {
				return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
			}
			else return false;
		}
		#endregion

	} // end EPLineItem



	/// <summary>
	/// A typed view over an IList of BillToAddress cores. It does not copy that list, so changes
	/// made here and changes made by whoever owns m_List are visible to both.
	/// </summary>
	public sealed class EPLineItemList : ICloneable, System.Collections.Generic.IList<EPLineItem>, System.Collections.IList {
		System.Collections.IList m_List = null;
		/// <summary>
		/// Fixed at construction. When true, every mutating member throws NotSupportedException
		/// before touching m_List, while reads, searches and enumeration still work.
		/// </summary>
		private bool readOnly = false;

		internal EPLineItemList(System.Collections.IList list, bool readOnly) {
			m_List = list;
			this.readOnly = readOnly;
		}

		public void Add(EPLineItem value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			// Only the core is stored, so adding the same EPLineItem twice stores one core at two
			// positions.
			m_List.Add(UnwrapHelper(value));
		}

		public bool Contains(EPLineItem value) {
			// Comparison is made on the core, so two different wrappers around one stored core
			// both count as contained.
			return m_List.Contains(UnwrapHelper(value));
		}

		public int IndexOf(EPLineItem value) {
			return m_List.IndexOf(UnwrapHelper(value));
		}

		public void Insert(int index, EPLineItem value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value));
		}

		public bool Remove(EPLineItem value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			// Membership is checked before removing because IList.Remove returns nothing. A value
			// that is not in the list leaves it unchanged and yields false.
			bool contained = m_List.Contains(UnwrapHelper(value));
			m_List.Remove(UnwrapHelper(value));
			return contained;
		}

		public void CopyTo(EPLineItem[] array, int index) {
			// The typed enumerator already wraps each element, and Wrap returns an EPLineItem
			// unchanged, so WrapHelper does not wrap twice here. Copying stops quietly once the
			// array is full: five items copied into a length-3 array at index 1 fill only
			// positions 1 and 2.
			System.Collections.IEnumerator e = GetEnumerator();
			while (e.MoveNext() && index < array.Length) array.SetValue(WrapHelper(e.Current), index++);
		}

		public System.Collections.Generic.IEnumerator<EPLineItem> GetEnumerator() {
			// A new wrapper is built each time an element is read, so two passes over the list
			// yield different EPLineItem objects sharing the same cores.
			return new EPLineItemEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
		}

		// IList implementation
		public int Add(object value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			// Returns the position reported by the underlying list.
			return m_List.Add(UnwrapHelper(value));
		}

		public bool Contains(object value) {
			return m_List.Contains(UnwrapHelper(value));
		}

		public int IndexOf(object value) {
			return m_List.IndexOf(UnwrapHelper(value));
		}

		public void Insert(int index, object value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value));
		}

		/// <summary>
		/// The untyped IList indexer wraps on read and unwraps on write, in the same way as the
		/// typed indexer.
		/// </summary>
		object System.Collections.IList.this[int index] {
			get { return WrapHelper(m_List[index]); ; }
			set {
				if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value);
			}
		}

		public void Remove(object value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Remove(UnwrapHelper(value));
		}

		// ICollection implementation
		public void CopyTo(System.Array array, int index) {
			// Walks m_List directly, so each raw core is wrapped here; like the typed overload, it
			// stops when the array runs out of room.
			System.Collections.IEnumerator e = m_List.GetEnumerator();
			while (e.MoveNext() && index < array.Length) array.SetValue(WrapHelper(e.Current), index++);
		}

		/// <summary>
		/// A value that is already an EPLineItem passes through unchanged; anything else must be a
		/// BillToAddress, or the cast throws InvalidCastException.
		/// </summary>
		private static object Wrap(object o) {
			if(o is EPLineItem) return o;
			else return new EPLineItem((BillToAddress)o);
		}

		/// <summary>
		/// Accepts either a raw core or a wrapper; a value of any other type fails the EPLineItem
		/// cast.
		/// </summary>
		private static object Unwrap(object o) {
			if(o is BillToAddress) return o;
			else return ((EPLineItem)o).Unwrap();
		}

		private object WrapHelper(object o) {
			// Null elements stay null instead of being wrapped, and the same holds for
			// UnwrapHelper on the way in.
			return o == null ? null : Wrap(o);
		}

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
		/// Each item is cloned before it is added, so the two lists do not share wrappers. An empty
		/// source adds nothing, and on a read-only list the first Add throws.
		/// </summary>
		public void AddRange(EPLineItemList coll) {
			foreach(EPLineItem item in coll) {
				Add((EPLineItem)item.Clone());
			}
		}

		public void Clear() {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Clear();
		}

		public bool IsFixedSize {
			get { return m_List.IsFixedSize; }
		}

		public bool IsReadOnly {
			get { return readOnly; }
		}

		public void RemoveAt(int index) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List.RemoveAt(index);
		}

		public EPLineItem this[int index] {
			get {
				// Each call wraps the stored core anew, so list[0] read twice gives two distinct
				// objects, and a property set through either one changes the stored item.
				return (EPLineItem)WrapHelper(m_List[index]);
			}
			set {
				if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value);
			}
		}

		// IEnumerable implementation
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
			// The non-generic path uses the same Wrap delegate, so enumerating through either
			// interface yields EPLineItem objects.
			return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
		}

		public object Clone() {
			// Builds an independent ObjectList by cloning each element's wrapper and storing the
			// clone's core. The copy keeps this list's read-only flag.
			ObjectList newlist = new ObjectList();
			for(int i = 0; i < Count; i++) {
				newlist.Add(UnwrapHelper(this[i].Clone()));
			}
			return new EPLineItemList(newlist, readOnly);
		}
	} // end EPLineItemList

	/// <summary>
	/// Adapts an untyped enumerator over cores to IEnumerator&lt;EPLineItem&gt;. Wrapping happens
	/// on each Current read, not on MoveNext.
	/// </summary>
	public class EPLineItemEnumerator : System.Collections.Generic.IEnumerator<EPLineItem> {
		private WrapDelegate Wrap;
		System.Collections.IEnumerator m_Enumerator = null;

		internal EPLineItemEnumerator(System.Collections.IEnumerator enumerator, WrapDelegate wrap) {
			m_Enumerator = enumerator;
			Wrap = wrap;
		}

		protected object WrapHelper(object o) {
			return o == null ? null : Wrap(o);
		}

		public EPLineItem Current {
			get { return (EPLineItem)WrapHelper(m_Enumerator.Current); }
		}

		object System.Collections.IEnumerator.Current {
			get { return WrapHelper(m_Enumerator.Current); }
		}

		public bool MoveNext() {
			return m_Enumerator.MoveNext();
		}

		public void Reset() {
			m_Enumerator.Reset();
		}

		public void Dispose() {
			// Drops the reference to the inner enumerator; non-generic IEnumerator has no Dispose
			// to pass the call on to.
			m_Enumerator = null;
		}

	}
} // end namespace
