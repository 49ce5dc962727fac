namespace nsoftware.InPay{
	using PaymentGateway;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;

    #region ProxyEnumerator Class
    /// <summary>
    /// Adapts an untyped enumerator over proxy settings so callers see Proxy items. Wrapping is
    /// repeated on every read of Current.
    /// </summary>
    public class ProxyEnumerator : IEnumerator<Proxy> {
        private WrapDelegate Wrap;
        private IEnumerator m_Enumerator = null;

        internal ProxyEnumerator(IEnumerator enumerator, WrapDelegate wrap){
            m_Enumerator = enumerator;
            Wrap = wrap;
        }

        /// <summary>
        /// Null elements stay null and skip the wrap delegate.
        /// </summary>
        protected object WrapHelper(object o){
            return o == null ? null : (object)Wrap(o);
        }

        /// <summary>
        ///Gets the element at the current position of the enumerator.
        /// </summary>
        public Proxy Current{
            get{
				// Each read may build a new Proxy wrapper, so compare by content rather than by
				// reference.
				return (Proxy)(WrapHelper(m_Enumerator.Current));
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

    #region ProxyList Class
    /// <summary>
    /// Typed view over an untyped list of ProxySettings records. Elements are wrapped on read and
    /// unwrapped on write, and every mutator checks the read-only flag first.
    /// </summary>
    public sealed class ProxyList: IList<Proxy>, ICollection<Proxy>, IEnumerable<Proxy>, IList, ICollection, IEnumerable, ICloneable{
        private IList m_List=null;
        private bool readOnly=false;

        /// <summary>
        /// The list is kept by reference. Edits made here change the caller's list as well.
        /// </summary>
        internal ProxyList(IList list, bool readOnly){
            m_List = list;
            this.readOnly = readOnly;
        }

        #region Generic Members

        /// <summary>
        ///Adds an element to the end of the List.
        /// </summary>
        public void Add(Proxy value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // The raw settings are stored, not the wrapper, to keep one element type in the list.
            m_List.Add((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Determines whether an element is in the List.
        /// </summary>
        public bool Contains(Proxy value){
            // Membership is decided by the settings record's equality, not by the Proxy wrapper.
            return m_List.Contains((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Returns the zero-based index of the first occurrence of a value in the List .
        /// </summary>
        public int IndexOf(Proxy value){
            return m_List.IndexOf((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Inserts an element into the List at the specified index.
        /// </summary>
        public void Insert(int index, Proxy value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, (Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Removes the first occurrence of a specific object from the List .
        /// </summary>
        public bool Remove(Proxy value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // Membership is tested first because IList.Remove gives no result. Returns false and
            // leaves the list unchanged when the item is absent.
            bool result = m_List.Contains(UnwrapHelper(value)); m_List.Remove((Object) UnwrapHelper(value));
            return result; 
        }

        /// <summary>
        ///Copies the elements of the List to an Array, starting at a particular Array index.
        /// </summary>
        public void CopyTo(Proxy[] array, int index){
            // Copies from the offset until either side runs out. A short array simply receives
            // fewer elements.
            IEnumerator value = GetEnumerator();
            while(value.MoveNext() && index < array.Length) array.SetValue(WrapHelper(value.Current), index++);
        }

        /// <summary>
        ///Returns an enumerator that can iterate through the List.
        /// </summary>
        public IEnumerator<Proxy> GetEnumerator(){
            IEnumerator enumerator = m_List.GetEnumerator();
            return new ProxyEnumerator(enumerator, new WrapDelegate(Wrap));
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
            IEnumerator value = m_List.GetEnumerator();
            while(value.MoveNext() && index < array.Length) array.SetValue(WrapHelper(value.Current), index++);
        }
        /// <summary>
        /// Passes through an existing Proxy. A value that is neither Proxy nor ProxySettings throws
        /// InvalidCastException.
        /// </summary>
        private static object Wrap(object o){
            if (o is Proxy)
 return o; else return (new Proxy((ProxySettings)o));}
        /// <summary>
        /// The inverse of Wrap, used before every store and search.
        /// </summary>
        private static object Unwrap(object o){
            if (o is ProxySettings)
 return o; else return ((Proxy)o).Unwrap();}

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
        public void AddRange(ProxyList coll)
        {
            // Clones each Proxy so that the two lists never share a settings record. A read-only
            // target throws on the first element.
            foreach(Proxy p in coll)
                Add((Proxy)p.Clone());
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
            // Only this wrapper's flag is reported. The underlying list may still accept changes
            // made through other references.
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
        public Proxy this[int index]{
            get{ return (Proxy)WrapHelper(m_List[index]); }
            set {
                if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index]=UnwrapHelper(value);
            }
        }

		IEnumerator IEnumerable.GetEnumerator(){
            // Untyped enumeration uses WrappingEnumerator with the same Wrap, so it also yields
            // Proxy objects.
            return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }
        #endregion
        /// <summary>
        /// Returns a copy of this object.
        /// </summary>
        public object Clone(){
            // Deep copy: each Proxy is cloned into a fresh ObjectList, and the read-only flag is
            // kept.
            ObjectList col = new ObjectList();
            for (int i=0; i<Count; i++){
            	col.Add(UnwrapHelper(this[i].Clone()));
            }
            return new ProxyList(col, readOnly);
        }
    }
    #endregion

	#region Proxy Class

	/// <summary>
	///  Proxy stores information about how to connect via proxy to a server.
	/// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))] 
	public class Proxy: ICloneable, IDisposable, IDescriptiveProps{
		/// <summary>
		/// All properties read and write this settings record directly, so the wrapper holds no
		/// state of its own.
		/// </summary>
		private ProxySettings obj = null;

		public Proxy(){
			obj = new ProxySettings();
		}

		/// <summary>
		/// Server and port go straight to the settings record. Any validation is left to that
		/// record.
		/// </summary>
		public Proxy(string server, int port){
			obj = new ProxySettings(server, port);
		}

		public Proxy(string server, int port, string user, string password){
			obj = new ProxySettings(server, port, user, password);
		}

		/// <summary>
		/// Wraps existing settings without copying them, so changes here are seen wherever the
		/// record is held.
		/// </summary>
		internal Proxy(ProxySettings obj){
			this.obj = obj;
		}

		/// <summary>
		/// Returns the live record, which lists use for storing and comparing.
		/// </summary>
		internal ProxySettings Unwrap(){
			return obj;
		}
		/// <summary>
		///  The authentication scheme to use.
		/// </summary>
		[DefaultValue(ProxyAuthSchemes.authBasic)]
		public ProxyAuthSchemes AuthScheme {
			get {
				try {
					// The scheme is stored as an int and cast back without a range check. An int
					// with no matching name comes back as an unnamed enum value.
					return (ProxyAuthSchemes)obj.GetState();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					// The enum travels as its underlying int, so the record only ever sees the
					// numeric value.
					obj.SetState((int)value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  Whether the default proxy settings should be obtained from an environment variable. Note that this only applies if no Server is specified.
		/// </summary>
		[DefaultValue(false)]
		public bool AutoDetect {
			get {
				try {
					// AutoDetect is kept in the record's enabled flag.
					return obj.IsEnabled();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetEnabled(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  A password if authentication is being used.
		/// </summary>
		[DefaultValue("")]
		public string Password {
			get {
				try {
					return obj.GetPassword();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetPassword(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The TCP port for the Proxy Server.
		/// </summary>
		[DefaultValue(80)]
		public int Port {
			get {
				try {
					return obj.GetPort();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetPort(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  The name or IP address of a proxy server (HTTP Proxy, SOCKS 4, or SOCKS 5) to route requests.
		///  If this property is set, all requests will be passed as specified to the proxy server given here for
		///  processing. If not set, connections are made directly to the hosts. This proxy server will
		///  be connected to using the TCP protocol. If authentication is being used set the Username
		///  and Password to specify the credentials.
		/// </summary>
		[DefaultValue("")]
		public string Server {
			get {
				try {
					return obj.GetHost();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetHost(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  Whether the proxy uses SSL and whether to use implicit or explicit SSL.
		/// </summary>
		[DefaultValue(ProxySSLTypes.psAutomatic)]
		public ProxySSLTypes SSL {
			get {
				try {
					// The SSL mode is stored as an int scheme value and cast back unchecked, like
					// AuthScheme.
					return (ProxySSLTypes)obj.GetScheme();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetScheme((int)value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		///  A username if authentication is being used.
		/// </summary>
		[DefaultValue("")]
		public string User {
			get {
				try {
					return obj.GetUsername();
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
			set {
				try {
					obj.SetUsername(value);
				}catch(CodedException ex) {
					throw new InPayException(ex);
				}
			}
		}

		/// <summary>
		/// After Dispose the record is null, so any later property access, Clone or Unwrap throws
		/// NullReferenceException.
		/// </summary>
		public void Dispose(){
			// Dispose is called only when the record implements IDisposable. Otherwise the
			// reference is simply dropped.
			if (!(obj == null || !(obj is IDisposable))) {
				((IDisposable)(object)obj).Dispose();
			}
			obj = null;
		}

		public object Clone(){
			// Clones the record, so edits to the copy never reach this proxy's settings.
			return new Proxy((ProxySettings)obj.Clone());
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetDescriptiveProps() {
			// Returns an empty array, never null, when the record does not describe itself.
			if (obj is IDescriptiveProps) {
				return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
			}
			return new string[0];
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool GetShouldSerialize() {
			// Returns false when the record cannot say, so the designer does not serialize it.
			if (obj is IDescriptiveProps) {
				return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
			}
			return false;
		}
	}
	#endregion
}
