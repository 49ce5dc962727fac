/*
 * Holds one unsigned integer controller object. ReadValues loads the value and limits, and
 * WriteChanges sends Value back under the same id.
 */
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class UIntWrapper : UIntData, IDataWrapper
    {
        internal new ComObjectType ObjectId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        internal UIntWrapper(ComObjectType objectId) => ObjectId = objectId;

        void IDataWrapper.WriteChanges(IControllerCore objectService) => objectService.WriteComObject(ObjectId, Value);

        void IDataWrapper.ReadValues(ComObjectValue source)
        {
            IsRefreshing = true;
            
            Value = source.GetValue<uint>();
            VolatileValue = Value;
            // The limits are taken from iMinValue and iMaxValue and cast to uint; HasChanged is
            // cleared last so the read does not count as a pending change.
            ControllerMinimum = (uint)source.iMinValue;
            ControllerMaximum = (uint)source.iMaxValue;

            HasChanged = false;
            IsRefreshing = false;
        }
    }
}
