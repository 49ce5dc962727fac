namespace nsoftware.InPay{
	using PaymentGateway;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    #region EPCustomerEnumerator Class
    /// <summary>
    /// Adapts an untyped enumerator over customer records so callers see EPCustomer items. Wrapping
    /// is repeated on every read of Current.
    /// </summary>
    public class EPCustomerEnumerator : IEnumerator<EPCustomer> {
        private WrapDelegate Wrap;
        private IEnumerator m_Enumerator = null;

        internal EPCustomerEnumerator(IEnumerator enumerator, WrapDelegate wrap){
            m_Enumerator = enumerator;
            Wrap = wrap;
        }

        /// <summary>
        /// Null elements stay null and never reach the wrap delegate's cast.
        /// </summary>
        protected object WrapHelper(object o){
            return o == null ? null : (object)Wrap(o);
        }

        /// <summary>
        ///Gets the element at the current position of the enumerator.
        /// </summary>
        public EPCustomer Current{
            get{
				// Each read may create a new wrapper, so reference equality between reads is not
				// guaranteed.
				return (EPCustomer)(WrapHelper(m_Enumerator.Current));
            }
        }
        object IEnumerator.Current{
            get{
                return WrapHelper(m_Enumerator.Current);
            }
        }

        /// <summary>
        ///Advances the enumerator to the next element of the collection.
        /// </summary>
        public bool MoveNext(){
            return m_Enumerator.MoveNext();
        }

        /// <summary>
        ///Sets the enumerator to its initial position, which is before the first element in the collection.
        /// </summary>
        public void Reset(){
            m_Enumerator.Reset();
        }

        /// <summary>
        ///Releases any resources used by the enumerator.
        /// </summary>
        public void Dispose(){
            // Only the reference is dropped. Any later use of the enumerator throws
            // NullReferenceException.
            m_Enumerator = null;
        }

    }
    #endregion

    #region EPCustomerList Class
    /// <summary>
    /// Typed view over an untyped list of CustomerAggregate records. Reads wrap elements and writes
    /// unwrap them. Every mutator checks the read-only flag first, and that flag is fixed at
    /// construction.
    /// </summary>
    public sealed class EPCustomerList: IList<EPCustomer>, ICollection<EPCustomer>, IEnumerable<EPCustomer>, IList, ICollection, IEnumerable, ICloneable{
        private IList m_List=null;
        private bool readOnly=false;

        /// <summary>
        /// The list is shared, not copied, so changes flow both ways between this wrapper and the
        /// list's owner.
        /// </summary>
        internal EPCustomerList(IList list, bool readOnly){
            m_List = list;
            this.readOnly = readOnly;
        }

        #region Generic Members

        /// <summary>
        ///Adds an element to the end of the List.
        /// </summary>
        public void Add(EPCustomer value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // The raw record is stored so that the underlying list keeps a single element type.
            m_List.Add((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Determines whether an element is in the List.
        /// </summary>
        public bool Contains(EPCustomer value){
            // Equality is tested on the unwrapped record, not on the EPCustomer wrapper.
            return m_List.Contains((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Returns the zero-based index of the first occurrence of a value in the List .
        /// </summary>
        public int IndexOf(EPCustomer value){
            return m_List.IndexOf((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Inserts an element into the List at the specified index.
        /// </summary>
        public void Insert(int index, EPCustomer value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, (Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Removes the first occurrence of a specific object from the List .
        /// </summary>
        public bool Remove(EPCustomer value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // Presence is checked first because IList.Remove does not report whether it removed
            // anything. The result is false when the item was absent.
            bool result = m_List.Contains(UnwrapHelper(value)); m_List.Remove((Object) UnwrapHelper(value));
            return result; 
        }

        /// <summary>
        ///Copies the elements of the List to an Array, starting at a particular Array index.
        /// </summary>
        public void CopyTo(EPCustomer[] array, int index){
            // Copying stops at whichever ends first, the list or the array, so no exception is
            // raised for a short array.
            IEnumerator value = GetEnumerator();
            while(value.MoveNext() && index < array.Length) array.SetValue(WrapHelper(value.Current), index++);
        }

        /// <summary>
        ///Returns an enumerator that can iterate through the List.
        /// </summary>
        public IEnumerator<EPCustomer> GetEnumerator(){
            IEnumerator enumerator = m_List.GetEnumerator();
            // The static Wrap is shared with the indexer, so both paths produce the same kind of
            // object.
            return new EPCustomerEnumerator(enumerator, new WrapDelegate(Wrap));
        }

		#endregion

        #region IList Members

        /// <summary>
        ///Adds an object to the end of the List.
        /// </summary>
        public int Add(object value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            return m_List.Add(UnwrapHelper(value));
        }

        /// <summary>
        ///Determines whether an element is in the List.
        /// </summary>
        public bool Contains(object value){
            return m_List.Contains(UnwrapHelper(value));
        }

        /// <summary>
        ///Returns the zero-based index of the first occurrence of a value in the List .
        /// </summary>
        public int IndexOf(object value){
            return m_List.IndexOf(UnwrapHelper(value));
        }

        /// <summary>
        ///Inserts an element into the List at the specified index.
        /// </summary>
        public void Insert(int index, object value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }

        object IList.this[int index]{
            get{ return WrapHelper(m_List[index]); }
            set{
                if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index]=UnwrapHelper(value); }
        }
        /// <summary>
        ///Removes the first occurrence of a specific object from the List .
        /// </summary>
        public void Remove(object value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Remove(UnwrapHelper(value));
        }

        /// <summary>
        ///Copies the elements of the List to an Array, starting at a particular Array index.
        /// </summary>
        public void CopyTo(Array array, int index){
            // The raw list is enumerated here, so each element is wrapped exactly once on the way
            // into the array.
            IEnumerator value = m_List.GetEnumerator();
            while(value.MoveNext() && index < array.Length) array.SetValue(WrapHelper(value.Current), index++);
        }
        /// <summary>
        /// Accepts both wrapped and raw items. Any other type throws InvalidCastException.
        /// </summary>
        private static object Wrap(object o){
            if (o is EPCustomer)
 return o; else return (new EPCustomer((CustomerAggregate)o));}
        /// <summary>
        /// The inverse of Wrap. Raw records pass unchanged and wrappers give back their inner
        /// record.
        /// </summary>
        private static object Unwrap(object o){
            if (o is CustomerAggregate)
 return o; else return ((EPCustomer)o).Unwrap();}

        private object WrapHelper(object o){
            return o==null ? null : Wrap(o);
        }
        private object UnwrapHelper(object o){
            return o==null ? null : Unwrap(o);
        }
        #endregion

        #region ICollection Members
        /// <summary>
        ///Gets the number of elements actually contained in the List.
        /// </summary>
        public int Count{
            get{ return m_List.Count; }
        }
        /// <summary>
        ///Gets a value indicating whether access to the List is synchronized (thread-safe).
        /// </summary>
        public bool IsSynchronized{
            get{ return m_List.IsSynchronized; }
        }
        /// <summary>
        ///Gets an object that can be used to synchronize access to the List.
        /// </summary>
        public object SyncRoot{
            get{ return m_List.SyncRoot; }
        }
        #endregion

        #region Whole-List Operations
        /// <summary>
        ///Adds the elements of a collection to the end of the List.
        /// </summary>
        public void AddRange(EPCustomerList coll)
        {
            // Each customer is cloned so that records are not shared across lists. A read-only
            // target fails on the first element.
            foreach(EPCustomer p in coll)
                Add((EPCustomer)p.Clone());
        }
        /// <summary>
        ///Removes all elements from the List.
        /// </summary>
        public void Clear(){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Clear();
        }
        #endregion

        #region IList-Only Members
        /// <summary>
        ///Gets a value indicating whether the List has a fixed size.
        /// </summary>
        public bool IsFixedSize{
            get{ return m_List.IsFixedSize; }
        }
        #endregion

        #region Universal Members
        /// <summary>
        ///Gets a value indicating whether the List is read-only.
        /// </summary>
        public bool IsReadOnly{
            // Reflects this wrapper's flag only, not the underlying list's own state.
            get{ return readOnly; }
        }
        /// <summary>
        ///Removes the element at the specified index of the List.
        /// </summary>
        public void RemoveAt(int index){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.RemoveAt(index);
        }
        /// <summary>
        ///Gets or sets the element at the specified index.
        /// </summary>
        public EPCustomer this[int index]{
            get{ return (EPCustomer)WrapHelper(m_List[index]); }
            set {
                if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index]=UnwrapHelper(value);
            }
        }

		IEnumerator IEnumerable.GetEnumerator(){
            // Non-generic enumeration goes through WrappingEnumerator with the same Wrap, so
            // untyped foreach also yields EPCustomer.
            return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }
        #endregion
        /// <summary>
        /// Returns a copy of this object.
        /// </summary>
        public object Clone(){
            // Deep copy into a fresh ObjectList. The result keeps this list's read-only setting
            // and has no tie to m_List.
            ObjectList col = new ObjectList();
            for (int i=0; i<Count; i++){
            	col.Add(UnwrapHelper(this[i].Clone()));
            }
            return new EPCustomerList(col, readOnly);
        }
    }
    #endregion

	#region EPCustomer Class

	/// <summary>
	///  EPCustomer stores additional profile for a processor customer.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))] 
	public class EPCustomer: ICloneable, IDisposable, IDescriptiveProps{
		/// <summary>
		/// Every property reads and writes this record directly, so the wrapper holds no state of
		/// its own.
		/// </summary>
		private CustomerAggregate obj = null;

		/// <summary>
		/// Starts with a new, empty record owned by this wrapper.
		/// </summary>
		public EPCustomer(){
			obj = new CustomerAggregate();
		}

		/// <summary>
		/// Wraps an existing record without copying it. Edits through this object change the record
		/// that the list or the gateway holds.
		/// </summary>
		internal EPCustomer(CustomerAggregate obj){
			this.obj = obj;
		}

		/// <summary>
		/// Hands back the live record, not a copy. Lists use it to store and compare the raw item.
		/// </summary>
		internal CustomerAggregate Unwrap(){
			return obj;
		}
		/// <summary>
		///  The street address of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string Address {
			// Every accessor follows one rule: a CodedException from the record becomes
			// InPayException, and any other exception propagates unchanged.
			get {
				try {
					return obj.GetAddress();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetAddress(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  (Optional) This is an extended field for the Address above.Usuall the second line of address, such as apartment, suit unt,office, floor etc. of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string Address2 {
			get {
				try {
					return obj.GetAddress2();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetAddress2(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  All fields of the Customer as one XML aggregate.
		/// </summary>
		[DefaultValue("")]
		public string Aggregate {
			// Exposes the whole record as one XML string. Setting it parses the XML into this
			// record rather than replacing the record object, so other holders of the record see
			// the result.
			get {
				try {
					return obj.ToXml();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					// A parse failure that raises CodedException arrives as InPayException.
					obj.ParseXml(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The City of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string City {
			get {
				try {
					return obj.GetCity();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetCity(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The Country Code of the Customer for billing. The country codes are listed in ISO 3166-1 alpha-2 codes e.g.US.
		/// </summary>
		[DefaultValue("")]
		public string Country {
			get {
				try {
					return obj.GetCountry();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetCountry(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The email address of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string Email {
			get {
				try {
					return obj.GetEmail();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetEmail(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The fax number of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string Fax {
			get {
				try {
					return obj.GetFax();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetFax(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  First name of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string FirstName {
			get {
				try {
					return obj.GetFirstName();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetFirstName(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  Full name of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string FullName {
			get {
				try {
					return obj.GetFullName();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetFullName(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  Id (ie. SSN or FEIN/FEID) number of the Customer 
		/// </summary>
		[DefaultValue("")]
		public string Id {
			get {
				try {
					return obj.GetId();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetId(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  Last name of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string LastName {
			get {
				try {
					return obj.GetLastName();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetLastName(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The phone number of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string Phone {
			get {
				try {
					return obj.GetPhone();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetPhone(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The State Code (ie. US 2 character code) of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string State {
			get {
				try {
					return obj.GetState();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetState(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The Zip code of the Customer for billing.
		/// </summary>
		[DefaultValue("")]
		public string Zip {
			get {
				try {
					return obj.GetZip();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetZip(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		/// After Dispose the record reference is null. Any later property access, Clone or Unwrap
		/// throws NullReferenceException rather than InPayException.
		/// </summary>
		public void Dispose(){
			if (!(obj == null || obj == null)) {
				((IDisposable)obj).Dispose();
			}
			obj = null;
		}

		public object Clone(){
			// Clones the record as well, so the copy can be edited without affecting this
			// customer.
			return new EPCustomer((CustomerAggregate)obj.Clone());
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetDescriptiveProps() {
			// Returns an empty array, never null, when the record does not provide descriptive
			// properties.
			if (obj is IDescriptiveProps) {
				return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
			}
			return new string[0];
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool GetShouldSerialize() {
			// Returns false when the record cannot say, so designers treat the object as having
			// nothing to serialize.
			if (obj is IDescriptiveProps) {
				return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
			}
			return false;
		}
	}
	#endregion
}
