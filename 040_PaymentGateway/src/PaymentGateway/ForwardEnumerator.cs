/*
 * A base forward-only iterator over a list, where HasNext is false when there is no list or the
 * position has reached its count, and Next returns the current item and advances; StringTokenizer2
 * overrides both.
 */
using System;
using System.Collections;

namespace PaymentGateway{
    internal class ForwardEnumerator{
        private ArrayList items;
        private int position;

        internal ForwardEnumerator() {
            position = 0;
            items = null;
        }

        public virtual Object Next() {
            if(items == null || position > items.Count) 
                throw new NoMoreElementsException();
            return items[position++];
        }

        public virtual bool HasNext() {
            return (items == null || position >= items.Count) ? false : true;
        }
    }
}
