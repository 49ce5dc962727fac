/*
 * Extends ArrayList with differently named helpers that forward to its own members, plus resizing,
 * a bracketed text form and a clone that stays an ObjectList.
 */
using System;
using System.Collections;

namespace PaymentGateway{

    /// <summary>
    /// Encapsulates an ArrayList with additional list helpers.
    /// </summary>
    internal sealed class ObjectList : ArrayList {
        public ObjectList() : base() {
        }

        public ObjectList(ICollection collection) : base(collection){
        }

        public ObjectList(int capacity) : base(capacity){
        }

        internal int Size() {
            return Count;
        }

        /// <summary>
        /// Shrinks or grows the list to exactly count items: with 5 items, SetCount(3) removes the
        /// items at indices 3 and 4, while SetCount(7) appends two null entries.
        /// </summary>
        internal void SetCount(int count) {
            if(count < Count) {
                RemoveRange(count, Count - count);
            } else {
                while(count > Count) {
                    Add(null);
                }
            }
        }

        /// <summary>
        /// The value comes before the index here, the reverse of ArrayList.Insert and of
        /// InsertValueAt.
        /// </summary>
        internal void InsertAt(Object value, int index) {
            Insert(index, value);
        }

        internal void AddItem(Object value) {
            Add(value);
        }

        internal void AddAll(ICollection collection) {
            AddRange(collection);
        }

        internal void InsertValueAt(int index, Object value) {
            InsertAt(value, index);
        }

        internal void SetAt(Object value, int index) {
            this[index] = value;
        }

        internal Object Last() {
            if(Count == 0) {
                throw new System.Exception();
            }
            return this[Count - 1];
        }

        internal bool IsEmpty() {
            return Count == 0;
        }

        internal Object ItemAt(int index) {
            return this[index];
        }

        /// <summary>
        /// Removes only the first element equal to value, as found by IndexOf, and reports whether
        /// one was found.
        /// </summary>
        internal bool RemoveItem(Object value) {
            int i = IndexOf(value);
            bool contained = !(i == -1);
            if(contained) {
                RemoveAt(IndexOf(value));
            }
            return contained;
        }

        internal void RemoveAtIndex(int index) {
            RemoveAt(index);
        }

        /// <summary>
        /// Items are joined by ", " inside brackets, with null items written as null, so a list
        /// holding 1, null and "x" prints [1, null, x].
        /// </summary>
        public override String ToString() {
            var builder = new System.Text.StringBuilder();
            builder.Append('[');
            for(int index = 0; index < Count; index++) {
                if(index > 0) {
                    builder.Append(", ");
                }
                builder.Append(this[index] == null ? "null" : this[index].ToString());
            }
            builder.Append(']');
            return builder.ToString();
        }

        public override Object Clone() {
            return new ObjectList(this);
        }
    }
}
