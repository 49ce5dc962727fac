/*
 * Holds one string controller object. Reads replace Value and reset HasChanged. Writes go either
 * to the controller name or to a regular com object, depending on the id.
 */
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Interop.DataWrapper
{
    internal class StringWrapper : StringData, IDataWrapper
    {
        internal new ComObjectType ObjectId { get; private set; }

        ComObjectType IDataWrapper.ObjectId => ObjectId;

        internal StringWrapper(ComObjectType objectId) => ObjectId = objectId;

        void IDataWrapper.WriteChanges(IControllerCore objectService)
        {
            // This relies on the ComObjectType order: every id from ProductName through ModelName,
            // both ends included, sets objectService.Name instead of calling WriteComObject.
            if (ObjectId >= ComObjectType.ProductName && ObjectId <= ComObjectType.ModelName)
            {
                objectService.Name = Value;
            }
            else
            {
                objectService.WriteComObject(ObjectId, Value);
            }
        }

        void IDataWrapper.ReadValues(ComObjectValue source)
        {
            IsRefreshing = true;
            
            Value = source.GetValue<string>();

            HasChanged = false;
            IsRefreshing = false;
        }
    }
}
