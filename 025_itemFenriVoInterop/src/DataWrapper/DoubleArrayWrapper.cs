/*
 * Adapts an indexed double on the controller, where one object id selects the element index and a
 * second id holds that element's value. Element values come in through SetValue. RefreshAllValues
 * asks the controller for each index given at construction. WriteChanges sends every pending
 * change as an index and value pair, then clears the pending set.
 */
using System.Collections.Generic;
using System.Linq;
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class DoubleArrayWrapper : DoubleArrayData, IArrayWrapper, IDataWrapper
    {
        private readonly List<int> _availableIndices;

        internal new ComObjectType ObjectId { get; private set; }

        internal ComObjectType IndexId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        /// <summary>
        /// Both arguments must be IDataWrapper instances, or the casts throw InvalidCastException;
        /// only their two object ids are kept, and the value object itself goes to the base.
        /// </summary>
        internal DoubleArrayWrapper(UIntData index, DoubleData value, params int[] indices)
            : base(value)
        {
            _availableIndices = indices.ToList();

            var valueWrapper = (IDataWrapper)value;
            var indexWrapper = (IDataWrapper)index;

            ObjectId = valueWrapper.ObjectId;
            IndexId = indexWrapper.ObjectId;
        }
        
        /// <summary>
        /// Unboxing needs a boxed double, so a boxed int or float throws InvalidCastException.
        /// </summary>
        void IArrayWrapper.SetValue(int index, object value) => RefreshValue(index, (double)value);

        void IArrayWrapper.RefreshAllValues(IControllerCore objectService)
        {
            // This only issues one request per known index; nothing in this method stores the
            // returned values.
            foreach (var index in _availableIndices)
            {
                objectService.GetComObjectValue(IndexId, index, ObjectId);
            }
        }

        void IDataWrapper.WriteChanges(IControllerCore objectService)
        {
            // Holding the lock on Changes across the writes and the clear means an entry added by
            // code that also locks Changes cannot be cleared before it is written.
            lock (Changes)
            {
                foreach (var value in Changes)
                {
                    //Schreibe den Index
                    objectService.WriteComObject(IndexId, value.Key, ObjectId, value.Value);
                }

                Changes.Clear();
                HasChanged = false;
            }
        }

        void IDataWrapper.ReadValues(ComObjectValue source)
        {
        }
    }
}
