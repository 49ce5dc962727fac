/*
 * Holds one integer controller object. Its value and limits are read from a ComObjectValue, and
 * the current Value is written back under the same id.
 */
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class IntWrapper : IntData, IDataWrapper
    {
        internal new ComObjectType ObjectId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        internal IntWrapper(ComObjectType objectId) => ObjectId = objectId;

        void IDataWrapper.WriteChanges(IControllerCore objectService) => objectService.WriteComObject(ObjectId, Value);

        void IDataWrapper.ReadValues(ComObjectValue source)
        {
            IsRefreshing = true;

            Value = source.GetValue<int>();
            VolatileValue = Value;
            // The limits come from iMinValue and iMaxValue, cast to int; HasChanged is cleared
            // afterwards so the loaded value does not stay marked as changed.
            ControllerMinimum = (int)source.iMinValue;
            ControllerMaximum = (int)source.iMaxValue;

            HasChanged = false;
            IsRefreshing = false;
        }
    }
}
