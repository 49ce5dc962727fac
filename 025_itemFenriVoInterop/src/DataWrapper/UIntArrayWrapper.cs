/*
 * Adapts an indexed unsigned value on the controller, with one id choosing the index and another
 * holding the value. SetValue stores an element, and RefreshAllValues requests each configured
 * index. WriteChanges sends every pending index and value pair, then clears the pending set under
 * the same lock.
 */
using System.Collections.Generic;
using System.Linq;
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class UIntArrayWrapper : UIntArrayData, IArrayWrapper, IDataWrapper
    {
        private readonly List<int> _availableIndices;

        internal new ComObjectType ObjectId { get; private set; }

        internal ComObjectType IndexId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        /// <summary>
        /// If either argument does not implement IDataWrapper, the cast throws
        /// InvalidCastException; only the two object ids are kept.
        /// </summary>
        internal UIntArrayWrapper(UIntData index, UIntData value, params int[] indices)
            : base(value)
        {
            _availableIndices = indices.ToList();

            var valueWrapper = (IDataWrapper)value;
            var indexWrapper = (IDataWrapper)index;

            ObjectId = valueWrapper.ObjectId;
            IndexId = indexWrapper.ObjectId;
        }

        /// <summary>
        /// Unboxing requires a boxed uint; a boxed int with the same number still throws
        /// InvalidCastException.
        /// </summary>
        void IArrayWrapper.SetValue(int index, object value) => RefreshValue(index, (uint)value);

        void IArrayWrapper.RefreshAllValues(IControllerCore objectService)
        {
            foreach (var index in _availableIndices)
            {
                objectService.GetComObjectValue(IndexId, index, ObjectId);
            }
        }

        void IDataWrapper.WriteChanges(IControllerCore objectService)
        {
            // Locking Changes during both the writes and the clear stops a change added under that
            // lock from being cleared without being sent.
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
