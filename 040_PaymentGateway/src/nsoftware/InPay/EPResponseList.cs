/*
 * Exposes a list of inner PaymentData objects as a typed list of EPResponse wrappers, serving both
 * IList<EPResponse> and the non-generic IList. Every value written is reduced to its PaymentData
 * by UnwrapHelper before it reaches the backing list. Every value read is turned back into an
 * EPResponse by WrapHelper, with nulls kept as null. The readOnly flag given to the internal
 * constructor blocks every change with NotSupportedException, but lookups, counts and enumeration
 * stay available. EPResponseEnumerator wraps elements one at a time, in the same way, as the
 * caller moves through the list.
 */
namespace nsoftware.InPay {
	using System;
	using System.Collections;
    using System.Collections.Generic;

	using PaymentGateway;

    /// <summary>
    /// A strongly-typed list of <see cref="EPResponse"/> elements. 
    /// </summary>
    public sealed class EPResponseList :  System.ICloneable, IList<EPResponse>, System.Collections.IList {
        /// <summary>
        /// Holds PaymentData items, or nulls, rather than EPResponse wrappers when it is filled
        /// through this class.
        /// </summary>
        private IList m_List = null;
	    /// <summary>
	    /// Fixed at construction; each mutating member tests it before touching m_List.
	    /// </summary>
	    private bool readOnly = false;

        /// <summary>
        /// The list passed in is used directly, not copied, so the caller and this wrapper see the
        /// same contents.
        /// </summary>
        internal EPResponseList(IList list, bool readOnly) {
            m_List = list;
	        this.readOnly = readOnly;
        }

        public void Add(EPResponse value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // The wrapper itself is discarded; only its PaymentData is kept, and reads later build
            // a new EPResponse around it.
            m_List.Add(UnwrapHelper(value));
        }
        public bool Contains(EPResponse value) {
            // Compares unwrapped PaymentData objects, so any EPResponse that wraps the same inner
            // object counts as a match.
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(EPResponse value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, EPResponse value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        public bool Remove(EPResponse value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // The presence test supplies the bool that IList.Remove does not return; when the item
            // is absent, nothing changes and false is returned.
            bool ret = m_List.Contains(UnwrapHelper(value));
            m_List.Remove(UnwrapHelper(value));
            return ret;
        }

        public void CopyTo(EPResponse[] array, int index) {
            // Items from the typed enumerator are already EPResponse objects, and Wrap hands them
            // back as they are, so they are not wrapped twice.
            System.Collections.IEnumerator enumerator = GetEnumerator();
            // Stops silently when the array runs out: an array of length 2 with index 0 and four
            // items receives only the first two.
            while (enumerator.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(enumerator.Current), index++);
        }

        public IEnumerator<EPResponse> GetEnumerator() {
            // The static Wrap method travels as a delegate, so the enumerator has no reference to
            // this list.
            return new EPResponseEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }  

        public int Add(object value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // Takes an EPResponse or a bare PaymentData; any other non-null object raises
            // InvalidCastException inside Unwrap.
            return m_List.Add(UnwrapHelper(value));
        }
        public bool Contains(object value) {
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(object value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, object value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        object System.Collections.IList.this[int index] {
            get {
                return WrapHelper(m_List[index]);
            }
            set {
	            if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index] = UnwrapHelper(value);
            }
        }
        public void Remove(object value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Remove(UnwrapHelper(value));
        }
        public void CopyTo(Array array, int index) {
            // Reads raw items straight from the backing list and wraps each one, rather than going
            // through the typed enumerator.
            System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
            while (enumerator.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(enumerator.Current), index++);
        }

        private static object Wrap(object o) {
            if (o is EPResponse) return o;
            else return new EPResponse((PaymentData) o);
        }
        private static object Unwrap(object o) {
            // PaymentData is kept as it is; anything else is cast to EPResponse, and its inner
            // object is returned.
            if (o is PaymentData) return o;
            else return ((EPResponse) o).Unwrap();
        }
        
        private object WrapHelper(object o) {
            // The null check runs first, because Wrap would cast null to PaymentData and wrap it
            // in an EPResponse.
            return o == null ? null : Wrap(o);
        }
        private object UnwrapHelper(object o) {
            return o == null ? null : Unwrap(o);
        }
            
        /// <summary>
        ///   The number of elements contained in the list.
        /// </summary>
        public int Count {
            get {
                return m_List.Count;
            }
        }

        public bool IsSynchronized {
            get {
                return m_List.IsSynchronized;
            }
        }
        public object SyncRoot {
            get {
                return m_List.SyncRoot;
            }
        }

        public void AddRange(EPResponseList coll) {
            foreach (EPResponse item in coll) {
                // Adds clones, not the source's wrappers, and goes through Add, so a read-only
                // target still throws.
                this.Add((EPResponse) item.Clone());
            }
        }

        public void Clear() {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Clear();
        }

        public bool IsFixedSize {
            get {
                return m_List.IsFixedSize;
            }
        }

        public bool IsReadOnly {
            // Returns this wrapper's own flag; the backing list's read-only state is not
            // consulted.
            get {
                return readOnly;
            }
        }

        public void RemoveAt(int index) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.RemoveAt(index);
        }

        /// <summary>
        ///   Indexer property for the list.
        /// </summary>
        public EPResponse this[int index] {
            get {
                // A new EPResponse is created on each access, so reading one index twice gives two
                // wrapper objects over the same PaymentData.
                return (EPResponse) WrapHelper(m_List[index]);
            }
            set {
	            if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index] = UnwrapHelper(value);
            }
        }

	    IEnumerator IEnumerable.GetEnumerator() {
            return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }

        /// <summary>
        ///   Returns a copy of the list.
        /// </summary>
        public object Clone() {
            // Builds an independent backing list from the unwrapped clones of all elements and
            // carries over readOnly; an element that is null would fail at its Clone call.
            ObjectList copy = new ObjectList();
            for (int i = 0; i < this.Count; i++) {
                copy.Add(UnwrapHelper(this[i].Clone()));   
            }
            return new EPResponseList(copy, readOnly);
        }
    }

    /// <summary>
    ///   An enumerator for walking the <see cref='EPResponseList'/>.
    /// </summary>
    public class EPResponseEnumerator : System.Collections.Generic.IEnumerator<EPResponse> {
	    private IEnumerator m_Enumerator = null;
        /// <summary>
        /// The wrapping function from the owning list, applied to each raw item the inner
        /// enumerator yields.
        /// </summary>
        private WrapDelegate Wrap;
        
        internal EPResponseEnumerator(IEnumerator enumerator, WrapDelegate wrap) {
            m_Enumerator = enumerator;
            Wrap = wrap;
        }
        
        /// <summary>
        ///   Wrap a nsoftware.* object in a wrapper object.
        /// </summary>
        protected object WrapHelper(object o) {
            return o == null ? null : Wrap(o);
        }
        
        /// <summary>
        ///   The current element in the enumeration.
        /// </summary>
        public EPResponse Current {
            get {
                // Wraps on every read of Current rather than caching, so each read returns a new
                // wrapper object.
                return ((EPResponse)WrapHelper(m_Enumerator.Current));
            }
        }

        /* Explicit implementation of nongeneric IEnumerator */
        object System.Collections.IEnumerator.Current {
            get {
                return WrapHelper(m_Enumerator.Current);
            }
        }

        /// <summary>
        ///   Attempts to advances the enumerator to the next element in the enumeration.
        /// </summary>
        public bool MoveNext() {
            return m_Enumerator.MoveNext();
        }
        
        /// <summary>
        ///   Sets the enumerator to its initial position, which is before the first element in the collection.
        /// </summary>
        public void Reset() {
            m_Enumerator.Reset();
        }

        /// <summary>
		///   Disposes the object.
		/// </summary>
		public void Dispose() {
		    // Clears the inner enumerator reference only; any MoveNext, Reset or Current call
		    // afterwards throws NullReferenceException.
		    m_Enumerator = null;
		}
    }
}
