/*
 * Presents a list of inner CardData objects as a typed list of EPCard wrappers, through both the
 * generic and the non-generic list interfaces. Writes pass each EPCard through UnwrapHelper, so
 * the backing list receives the inner object. Reads pass each stored item through WrapHelper,
 * which builds a fresh EPCard around it. A readOnly flag fixed at construction makes every
 * mutating member throw NotSupportedException, while reads and counts go straight to the backing
 * list. EPCardEnumerator applies the same wrapping to each element as enumeration advances.
 */
namespace nsoftware.InPay {
	using System;
	using System.Collections;
    using System.Collections.Generic;

	using PaymentGateway;

    /// <summary>
    /// A strongly-typed list of <see cref="EPCard"/> elements. 
    /// </summary>
    public sealed class EPCardList :  System.ICloneable, IList<EPCard>, System.Collections.IList {
        /// <summary>
        /// Backing store, holding CardData items (or nulls) rather than EPCard wrappers when it is
        /// filled through this class.
        /// </summary>
        private IList m_List = null;
	    /// <summary>
	    /// Set once by the constructor and checked by each mutating member; reads ignore it.
	    /// </summary>
	    private bool readOnly = false;

        /// <summary>
        /// Keeps the given list itself rather than a copy, so changes made here and through the
        /// caller's reference show up in both.
        /// </summary>
        internal EPCardList(IList list, bool readOnly) {
            m_List = list;
	        this.readOnly = readOnly;
        }

        public void Add(EPCard value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // Only the inner CardData is stored, so later reads return a new EPCard over that
            // object rather than the instance passed in.
            m_List.Add(UnwrapHelper(value));
        }
        public bool Contains(EPCard value) {
            // Matching is done on the unwrapped inner objects, so a different EPCard that wraps
            // the same CardData is found too.
            return m_List.Contains(UnwrapHelper(value));
        }
        public int IndexOf(EPCard value) {
            return m_List.IndexOf(UnwrapHelper(value));
        }
        public void Insert(int index, EPCard value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, UnwrapHelper(value));
        }
        public bool Remove(EPCard value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // IList.Remove returns nothing, so presence is tested first to produce the result;
            // removing an absent item leaves the list unchanged and returns false.
            bool ret = m_List.Contains(UnwrapHelper(value));
            m_List.Remove(UnwrapHelper(value));
            return ret;
        }

        public void CopyTo(EPCard[] array, int index) {
            // The typed enumerator already yields wrappers; WrapHelper returns each one as it is,
            // because Wrap passes an EPCard through untouched.
            System.Collections.IEnumerator enumerator = GetEnumerator();
            // Copying stops once the array is full instead of throwing: with an array of length 3,
            // index 1 and five items, only the first two items are copied, into slots 1 and 2.
            while (enumerator.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(enumerator.Current), index++);
        }

        public IEnumerator<EPCard> GetEnumerator() {
            // Passes the static Wrap as a delegate, so the enumerator can build wrappers without
            // holding this list.
            return new EPCardEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }  

        public int Add(object value) {
	        if (readOnly) throw new System.NotSupportedException("Operation prohibited: list is read-only.");
            // Accepts either an EPCard or a bare CardData; any other non-null type fails the cast
            // in Unwrap with InvalidCastException.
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
            // Unlike the typed overload, this walks the backing list directly and wraps each raw
            // item itself.
            System.Collections.IEnumerator enumerator = m_List.GetEnumerator();
            while (enumerator.MoveNext() && index < array.Length)
                array.SetValue(WrapHelper(enumerator.Current), index++);
        }

        private static object Wrap(object o) {
            if (o is EPCard) return o;
            else return new EPCard((CardData) o);
        }
        private static object Unwrap(object o) {
            // A CardData is stored as it is; otherwise the value must be an EPCard, and its inner
            // object is taken.
            if (o is CardData) return o;
            else return ((EPCard) o).Unwrap();
        }
        
        private object WrapHelper(object o) {
            // Null passes through unchanged, so null entries can be stored and are read back as
            // null.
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

        public void AddRange(EPCardList coll) {
            foreach (EPCard item in coll) {
                // Each item is cloned before it is added, so the two lists do not share wrappers;
                // the readOnly check in Add still applies.
                this.Add((EPCard) item.Clone());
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
            get {
                // Reports this wrapper's flag, not whether the backing list itself is read-only.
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
        public EPCard this[int index] {
            get {
                // Every call builds a new EPCard, so two reads of one index give different
                // wrappers over the same CardData, and a setter called on either one changes the
                // stored item.
                return (EPCard) WrapHelper(m_List[index]);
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
            // Fills a fresh backing list with the inner objects of cloned elements and keeps the
            // readOnly setting; every element must be non-null, since Clone is called on each one.
            ObjectList copy = new ObjectList();
            for (int i = 0; i < this.Count; i++) {
                copy.Add(UnwrapHelper(this[i].Clone()));   
            }
            return new EPCardList(copy, readOnly);
        }
    }

    /// <summary>
    ///   An enumerator for walking the <see cref='EPCardList'/>.
    /// </summary>
    public class EPCardEnumerator : System.Collections.Generic.IEnumerator<EPCard> {
	    private IEnumerator m_Enumerator = null;
        /// <summary>
        /// Supplied by the owning list; it turns each raw item from the inner enumerator into an
        /// EPCard.
        /// </summary>
        private WrapDelegate Wrap;
        
        internal EPCardEnumerator(IEnumerator enumerator, WrapDelegate wrap) {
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
        public EPCard Current {
            get {
                // A new wrapper is made on each read, so repeated reads without MoveNext return
                // distinct wrapper objects over the same item.
                return ((EPCard)WrapHelper(m_Enumerator.Current));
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
		    // Only drops the inner enumerator; after this, MoveNext, Reset or Current throw
		    // NullReferenceException.
		    m_Enumerator = null;
		}
    }
}
