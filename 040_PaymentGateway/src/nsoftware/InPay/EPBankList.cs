namespace nsoftware.InPay{
	using PaymentGateway;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;

    #region EPBankEnumerator Class
    /// <summary>
    /// Adapts an untyped enumerator over internal records so callers see EPBank items. Wrapping
    /// happens on every read of Current, not once per element.
    /// </summary>
    public class EPBankEnumerator : IEnumerator<EPBank> {
        private WrapDelegate Wrap;
        private IEnumerator m_Enumerator = null;

        /// <summary>
        /// The source enumerator is used as given. Moving this enumerator also moves the source,
        /// and both stay tied to the source list's own enumeration rules.
        /// </summary>
        internal EPBankEnumerator(IEnumerator enumerator, WrapDelegate wrap){
            m_Enumerator = enumerator;
            Wrap = wrap;
        }

        /// <summary>
        /// A null element comes back as null and never reaches the wrap delegate, whose cast would
        /// otherwise fail on it.
        /// </summary>
        protected object WrapHelper(object o){
            return o == null ? null : (object)Wrap(o);
        }

        /// <summary>
        ///Gets the element at the current position of the enumerator.
        /// </summary>
        public EPBank Current{
            get{
				// Each read calls the delegate again, so two reads at the same position can return
				// different wrapper objects. Compare by content, not by reference.
				return (EPBank)(WrapHelper(m_Enumerator.Current));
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
            // Advancing is passed straight through, so a change to the underlying list during
            // enumeration acts as it would on that list.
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
            // This only drops the reference. Calling MoveNext, Reset or Current after Dispose
            // throws NullReferenceException.
            m_Enumerator = null;
        }

    }
    #endregion

    #region EPBankList Class
    /// <summary>
    /// Typed view over an untyped list whose elements are AccountInfo records, or EPBank objects
    /// already. Reads wrap elements and writes unwrap them. The read-only flag is set once at
    /// construction and checked by every mutator before the list is touched.
    /// </summary>
    public sealed class EPBankList: IList<EPBank>, ICollection<EPBank>, IEnumerable<EPBank>, IList, ICollection, IEnumerable, ICloneable{
        private IList m_List=null;
        private bool readOnly=false;

        /// <summary>
        /// The list is kept by reference, not copied. Edits made here are visible to whoever else
        /// holds it, and the reverse is also true.
        /// </summary>
        internal EPBankList(IList list, bool readOnly){
            m_List = list;
            this.readOnly = readOnly;
        }

        #region Generic Members

        /// <summary>
        ///Adds an element to the end of the List.
        /// </summary>
        public void Add(EPBank value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // The raw record is stored, not the wrapper, so the underlying list holds the same
            // kind of item the gateway put there.
            m_List.Add((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Determines whether an element is in the List.
        /// </summary>
        public bool Contains(EPBank value){
            // The unwrapped record is compared, so the answer depends on the record's equality
            // rather than on which EPBank wrapper was passed.
            return m_List.Contains((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Returns the zero-based index of the first occurrence of a value in the List .
        /// </summary>
        public int IndexOf(EPBank value){
            return m_List.IndexOf((Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Inserts an element into the List at the specified index.
        /// </summary>
        public void Insert(int index, EPBank value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            m_List.Insert(index, (Object) UnwrapHelper(value));
        }

        /// <summary>
        ///Removes the first occurrence of a specific object from the List .
        /// </summary>
        public bool Remove(EPBank value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // Membership is checked before removing because IList.Remove returns nothing. If the
            // item is absent the result is false and the removal does nothing.
            bool result = m_List.Contains(UnwrapHelper(value)); m_List.Remove((Object) UnwrapHelper(value));
            return result; 
        }

        /// <summary>
        ///Copies the elements of the List to an Array, starting at a particular Array index.
        /// </summary>
        public void CopyTo(EPBank[] array, int index){
            // Copying begins at the given offset and stops when either the list or the array runs
            // out, so a short array receives only the leading elements.
            IEnumerator value = GetEnumerator();
            while(value.MoveNext() && index < array.Length) array.SetValue(WrapHelper(value.Current), index++);
        }

        /// <summary>
        ///Returns an enumerator that can iterate through the List.
        /// </summary>
        public IEnumerator<EPBank> GetEnumerator(){
            IEnumerator enumerator = m_List.GetEnumerator();
            // The same static Wrap is passed to the enumerator, so items from enumeration match
            // items from the indexer.
            return new EPBankEnumerator(enumerator, new WrapDelegate(Wrap));
        }

		#endregion

        #region IList Members

        /// <summary>
        ///Adds an object to the end of the List.
        /// </summary>
        public int Add(object value){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // Returns the position reported by the underlying list for the stored record.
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
            // The non-generic indexer shares the wrap and unwrap rules of the typed indexer.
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
            // This works like the typed overload but enumerates the raw list, so each element is
            // wrapped exactly once here.
            IEnumerator value = m_List.GetEnumerator();
            while(value.MoveNext() && index < array.Length) array.SetValue(WrapHelper(value.Current), index++);
        }
        /// <summary>
        /// Already-wrapped objects pass through unchanged. Anything that is neither EPBank nor
        /// AccountInfo fails with InvalidCastException.
        /// </summary>
        private static object Wrap(object o){
            if (o is EPBank)
 return o; else return (new EPBank((AccountInfo)o));}
        /// <summary>
        /// This mirrors Wrap. A raw AccountInfo is stored as is, and an EPBank gives up its inner
        /// record.
        /// </summary>
        private static object Unwrap(object o){
            if (o is AccountInfo)
 return o; else return ((EPBank)o).Unwrap();}

        private object WrapHelper(object o){
            return o==null ? null : Wrap(o);
        }
        /// <summary>
        /// Null is passed through so a null slot can be written or searched without a cast.
        /// </summary>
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
        public void AddRange(EPBankList coll)
        {
            // Each element is cloned so that the two lists never share a record. A read-only
            // target throws on the first Add, before anything is added.
            foreach(EPBank p in coll)
                Add((EPBank)p.Clone());
        }
        /// <summary>
        ///Removes all elements from the List.
        /// </summary>
        public void Clear(){
            if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
            // Clearing the shared list empties it for every holder of the same reference.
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
            // This reports only this wrapper's flag, not whether the underlying list accepts
            // changes.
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
        public EPBank this[int index]{
            // A null slot is returned as null, not as an empty EPBank.
            get{ return (EPBank)WrapHelper(m_List[index]); }
            set {
                if (readOnly) throw new NotSupportedException("Operation prohibited: list is read-only.");
                m_List[index]=UnwrapHelper(value);
            }
        }

		IEnumerator IEnumerable.GetEnumerator(){
            // The non-generic path uses WrappingEnumerator with the same Wrap, so foreach without
            // a type sees EPBank items too.
            return new WrappingEnumerator(m_List.GetEnumerator(), new WrapDelegate(Wrap));
        }
        #endregion
        /// <summary>
        /// Returns a copy of this object.
        /// </summary>
        public object Clone(){
            // Deep copy: every element is cloned into a new ObjectList, so the copy shares nothing
            // with m_List. The read-only flag carries over.
            ObjectList col = new ObjectList();
            for (int i=0; i<Count; i++){
            	col.Add(UnwrapHelper(this[i].Clone()));
            }
            return new EPBankList(col, readOnly);
        }
    }
    #endregion

}
