/*
 * Wraps a list of NameValuePair objects so callers see a typed list of EPSpecialField elements,
 * through both the generic and the non-generic IList. Storing an element strips it down to its
 * NameValuePair with UnwrapHelper. Retrieving an element builds a new EPSpecialField over the
 * stored pair with WrapHelper. When the instance is created read-only, all members that would
 * change the list throw NotSupportedException; reading, searching and counting still delegate to
 * the backing list. EPSpecialFieldEnumerator uses the same Wrap routine, so enumerated items match
 * what the indexer returns.
 */
namespace nsoftware.InPay {
	using System;
	using System.Collections;
    using System.Collections.Generic;

	using PaymentGateway;

    /// <summary>
    /// A strongly-typed list of <see cref="EPSpecialField"/> elements. 
    /// </summary>
    public sealed class EPSpecialFieldList :  System.ICloneable, IList<EPSpecialField>, System.Collections.IList {
        internal static byte[] RawBytes;
        /// <summary>
        /// Stores NameValuePair items, or nulls, rather than EPSpecialField wrappers when it is
        /// filled through this class.
        /// </summary>
        private IList m_List = null;
	    /// <summary>
	    /// Decided by the constructor; guards Add, Insert, Remove, RemoveAt, Clear and both indexer
	    /// setters.
	    /// </summary>
	    private bool readOnly = false;

        /// <summary>
        /// No copy is taken, so this object and its creator share one backing list and see each
        /// other's changes.
        /// </summary>
        internal EPSpecialFieldList(IList list, bool readOnly) {
            m_List = list;
	        this.readOnly = readOnly;
        }

        public void Add(EPSpecialField value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // The incoming wrapper is not kept, only its pair; reading this position later yields
            // a new EPSpecialField over that pair.
            m_List.Add(UnwrapHelper(value));
        }
        public bool Contains(EPSpecialField value) {
            // Looks up the unwrapped pair, so a separate EPSpecialField wrapping the same
            // NameValuePair is reported as present.
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(EPSpecialField value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, EPSpecialField value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        public bool Remove(EPSpecialField value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // IList.Remove gives no result, so Contains is asked first; an item that is not in the
            // list causes no change and yields false.
            bool ret = m_List.Contains(UnwrapHelper(value));
            m_List.Remove(UnwrapHelper(value));
            return ret;
        }

        public void CopyTo(EPSpecialField[] array, int index) {
            // Each enumerated value is already an EPSpecialField, and Wrap returns such values
            // unchanged, so nothing is wrapped twice.
            System.Collections.IEnumerator enumerator = GetEnumerator();
            // No error is raised when the array is too short: for a length-4 array, index 2 and
            // three fields, only the first two fields are written, into slots 2 and 3.
            while (enumerator.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(enumerator.Current), index++);
        }

        public IEnumerator<EPSpecialField> GetEnumerator() {
            // Gives the enumerator the static Wrap routine as a delegate instead of a reference to
            // this list.
            return new EPSpecialFieldEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }  

        public int Add(object value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // Both an EPSpecialField and a bare NameValuePair are accepted; a value of any other
            // non-null type fails the cast in Unwrap with InvalidCastException.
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
            // Enumerates the backing list's raw pairs directly and wraps each one before storing
            // it in the array.
            System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
            while (enumerator.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(enumerator.Current), index++);
        }

        private static object Wrap(object o) {
            if (o is EPSpecialField) return o;
            else return new EPSpecialField((NameValuePair) o);
        }
        private static object Unwrap(object o) {
            // A NameValuePair goes into the list as it is; any other value is treated as an
            // EPSpecialField and its pair is extracted.
            if (o is NameValuePair) return o;
            else return ((EPSpecialField) o).Unwrap();
        }
        
        private object WrapHelper(object o) {
            // Guards Wrap against null, so a null entry reads back as null instead of as a
            // wrapper.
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

        public void AddRange(EPSpecialFieldList coll) {
            foreach (EPSpecialField item in coll) {
                // Each field is cloned through EPSpecialField.Clone, which calls
                // NameValuePair.Duplicate, so the lists do not share wrappers; Add's read-only
                // check still applies.
                this.Add((EPSpecialField) item.Clone());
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
            // Reflects the flag given to the constructor, independent of the backing list's own
            // IsReadOnly.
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
        public EPSpecialField this[int index] {
            get {
                // Builds a new EPSpecialField each time, so setting Name or Value on the returned
                // object writes into the stored pair, even though the wrapper instance differs
                // between reads.
                return (EPSpecialField) WrapHelper(m_List[index]);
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
            // Creates a new backing list from the unwrapped clones of all elements and keeps
            // readOnly; null elements cannot be copied, since Clone is called on each one.
            ObjectList copy = new ObjectList();
            for (int i = 0; i < this.Count; i++) {
                copy.Add(UnwrapHelper(this[i].Clone()));   
            }
            return new EPSpecialFieldList(copy, readOnly);
        }
    }

    /// <summary>
    ///   An enumerator for walking the <see cref='EPSpecialFieldList'/>.
    /// </summary>
    public class EPSpecialFieldEnumerator : System.Collections.Generic.IEnumerator<EPSpecialField> {
	    private IEnumerator m_Enumerator = null;
        /// <summary>
        /// Provided by the owning list and applied to each raw pair the inner enumerator produces.
        /// </summary>
        private WrapDelegate Wrap;
        
        internal EPSpecialFieldEnumerator(IEnumerator enumerator, WrapDelegate wrap) {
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
        public EPSpecialField Current {
            get {
                // A new wrapper is built on every read, so holding onto Current is the way to keep
                // a single instance.
                return ((EPSpecialField)WrapHelper(m_Enumerator.Current));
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
		    // Releases only the inner enumerator reference; after this, MoveNext, Reset and
		    // Current throw NullReferenceException.
		    m_Enumerator = null;
		}
    }
}
