/*
 * Presents a shipping contact's name, address lines, city, state, zip, country, phone and email,
 * with all state kept in a private ShipToAddress core. EPShipInfo forwards each property to that
 * core and rethrows a CodedException as an InPayException. EPShipInfoList stores only cores in an
 * underlying IList: values are unwrapped on the way in and wrapped in a new EPShipInfo on the way
 * out. EPShipInfoEnumerator uses the list's Wrap delegate, so enumeration returns the same kind of
 * wrappers as the indexer.
 */
namespace nsoftware.InPay {
	using System;
	using System.ComponentModel;

	using PaymentGateway;

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class EPShipInfo : ICloneable, IDisposable, IDescriptiveProps {
		/// <summary>
		/// Holds every shipping field; each property call reaches it directly.
		/// </summary>
		private ShipToAddress obj = null;
		public EPShipInfo() {
			obj = new ShipToAddress();
		}

		/* Used for internal wrapping */
		internal EPShipInfo(ShipToAddress obj) {
			// Keeps the passed core by reference, so edits through this wrapper change the object
			// the caller or list already holds.
			this.obj = obj;
		}

		internal ShipToAddress Unwrap() {
			return obj;
		}

		#region " Properties / Events "
		/// <summary>
		/// Each property below maps one shipping field to a Get and Set pair on the core. Every
		/// string passes through unchanged, with only the exception type converted.
		/// </summary>
		[DefaultValue("")]
		public string Address {
			get {
				try {
					return obj.GetAddress();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetAddress(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Address2 {
			get {
				try {
					return obj.GetAddress2();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetAddress2(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string City {
			get {
				try {
					return obj.GetCity();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetCity(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Country {
			get {
				try {
					return obj.GetCountry();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetCountry(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Email {
			get {
				try {
					return obj.GetEmail();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetEmail(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string FirstName {
			get {
				try {
					return obj.GetFirstName();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetFirstName(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string LastName {
			get {
				try {
					return obj.GetLastName();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetLastName(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Phone {
			get {
				try {
					return obj.GetPhone();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetPhone(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string State {
			get {
				try {
					return obj.GetState();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetState(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Zip {
			get {
				try {
					return obj.GetZip();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetZip(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		#endregion

		#region " Methods "

		/// <summary>
		/// The core is disposed only if it implements IDisposable; clearing obj afterwards makes
		/// repeated calls skip disposal.
		/// </summary>
		public void Dispose() {
			if(obj != null && obj is IDisposable) {
				((IDisposable)obj).Dispose();
			}
			obj = null;
		}

		/// <summary>
		/// Wraps the core's clone in a fresh EPShipInfo rather than reusing this wrapper.
		/// </summary>
		public Object Clone() {
			return new EPShipInfo((ShipToAddress)obj.Clone());
		}
		#endregion
		#region " Reflected methods "
		/// <summary>
		/// Falls back to an empty array, or to false for GetShouldSerialize, when the core does not
		/// implement IDescriptiveProps.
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

	} // end EPShipInfo



	/// <summary>
	/// A typed view over an IList of ShipToAddress cores that works on the caller's list in place
	/// rather than on a copy.
	/// </summary>
	public sealed class EPShipInfoList : ICloneable, System.Collections.Generic.IList<EPShipInfo>, System.Collections.IList {
		System.Collections.IList m_List = null;
		/// <summary>
		/// Set once by the constructor; mutating members check it first and throw
		/// NotSupportedException, leaving m_List unchanged.
		/// </summary>
		private bool readOnly = false;

		internal EPShipInfoList(System.Collections.IList list, bool readOnly) {
			m_List = list;
			this.readOnly = readOnly;
		}

		public void Add(EPShipInfo value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			// The wrapper is discarded and only its core is kept; reading the element later
			// returns a different EPShipInfo over the same core.
			m_List.Add(UnwrapHelper(value));
		}

		public bool Contains(EPShipInfo value) {
			// Lookup compares cores, so a freshly read wrapper of a stored entry is found even
			// though it is a new object.
			return m_List.Contains(UnwrapHelper(value));
		}

		public int IndexOf(EPShipInfo value) {
			return m_List.IndexOf(UnwrapHelper(value));
		}

		public void Insert(int index, EPShipInfo value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			m_List.Insert(index, UnwrapHelper(value));
		}

		public bool Remove(EPShipInfo value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
			// Checked first because IList.Remove gives no result. Removing an absent entry changes
			// nothing and returns false.
			bool contained = m_List.Contains(UnwrapHelper(value));
			m_List.Remove(UnwrapHelper(value));
			return contained;
		}

		public void CopyTo(EPShipInfo[] array, int index) {
			// Elements from the typed enumerator are already wrapped, and Wrap passes them through
			// as is. Extra elements are dropped once index reaches array.Length, with no
			// exception.
			System.Collections.IEnumerator e = GetEnumerator();
			while (e.MoveNext() && index < array.Length) array.SetValue(WrapHelper(e.Current), index++);
		}

		public System.Collections.Generic.IEnumerator<EPShipInfo> GetEnumerator() {
			// Supplies the static Wrap as the delegate, so each Current read turns a stored core
			// into an EPShipInfo.
			return new EPShipInfoEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
		}

		// IList implementation
		public int Add(object value) {
			if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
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
			System.Collections.IEnumerator e = m_List.GetEnumerator();
			while (e.MoveNext() && index < array.Length) array.SetValue(WrapHelper(e.Current), index++);
		}

		/// <summary>
		/// An EPShipInfo is returned unchanged; any other non-null value is cast to ShipToAddress,
		/// and an unrelated type throws InvalidCastException.
		/// </summary>
		private static object Wrap(object o) {
			if(o is EPShipInfo) return o;
			else return new EPShipInfo((ShipToAddress)o);
		}

		/// <summary>
		/// Accepts a bare core as well as a wrapper; a value of any other type fails the EPShipInfo
		/// cast.
		/// </summary>
		private static object Unwrap(object o) {
			if(o is ShipToAddress) return o;
			else return ((EPShipInfo)o).Unwrap();
		}

		private object WrapHelper(object o) {
			// Keeps null as null in both directions, so null entries are neither wrapped nor
			// unwrapped.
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

		public void AddRange(EPShipInfoList coll) {
			// Adds a clone of each source entry through Add, so the read-only check applies and
			// the two lists hold separate objects.
			foreach(EPShipInfo item in coll) {
				Add((EPShipInfo)item.Clone());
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

		public EPShipInfo this[int index] {
			get {
				// Wraps on every read, so identity comparison of two reads of one index fails even
				// though both edit the same stored core.
				return (EPShipInfo)WrapHelper(m_List[index]);
			}
			set {
				if(readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
				m_List[index] = UnwrapHelper(value);
			}
		}

		// IEnumerable implementation
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
			// The non-generic enumerator shares the Wrap delegate, so a plain foreach over
			// IEnumerable also yields EPShipInfo objects.
			return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
		}

		public object Clone() {
			// Copies by cloning each element and storing only the clone's core. The new list is
			// detached from m_List but keeps the same read-only setting.
			ObjectList newlist = new ObjectList();
			for(int i = 0; i < Count; i++) {
				newlist.Add(UnwrapHelper(this[i].Clone()));
			}
			return new EPShipInfoList(newlist, readOnly);
		}
	} // end EPShipInfoList

	/// <summary>
	/// Turns an enumerator over ShipToAddress cores into one over EPShipInfo. Position moves are
	/// passed straight to the inner enumerator.
	/// </summary>
	public class EPShipInfoEnumerator : System.Collections.Generic.IEnumerator<EPShipInfo> {
		private WrapDelegate Wrap;
		System.Collections.IEnumerator m_Enumerator = null;

		internal EPShipInfoEnumerator(System.Collections.IEnumerator enumerator, WrapDelegate wrap) {
			m_Enumerator = enumerator;
			Wrap = wrap;
		}

		protected object WrapHelper(object o) {
			return o == null ? null : Wrap(o);
		}

		public EPShipInfo Current {
			// Wraps the current core on each access, so reading Current twice without moving
			// returns two different wrappers.
			get { return (EPShipInfo)WrapHelper(m_Enumerator.Current); }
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
			// Only releases the inner enumerator reference; nothing further is disposed.
			m_Enumerator = null;
		}

	}
} // end namespace
