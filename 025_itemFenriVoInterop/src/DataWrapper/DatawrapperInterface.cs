/*
 * Contracts for wrappers tied to one controller object that load values, write changes back, and
 * set array elements or refresh them all.
 */
using item.ControllerCore;

namespace item.FenriVo.Interop.DataWrapper
{
    internal interface IDataWrapper
    {
        ComObjectType ObjectId { get; }

        void WriteChanges(IControllerCore objectService);

        void ReadValues(ComObjectValue source);
    }

    internal interface IArrayWrapper
    {
        void SetValue(int index, object value);

        void RefreshAllValues(IControllerCore objectService);
    }
}
